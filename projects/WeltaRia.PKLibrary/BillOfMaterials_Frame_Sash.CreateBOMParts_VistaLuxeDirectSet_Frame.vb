' Builds the frame part of the bill of materials for one VistaLuxe direct-set window. It walks the
' rotated perimeter segments of the window and adds parts to oAssembly. Option answers, glass
' build, species and color, mull types and mitered-corner data are read once into locals. Each
' segment then chooses between a vinyl sub frame and a wood perimeter jamb, plus corner-post parts
' on a mitered right side, exterior nosing, interior stops, stop holders and sill parts. Every
' part call shares the one instruction list, oInstrList. Multi-segment hardware is counted during
' the loop and emitted once afterward, before the geo-BOM parts are combined and sorted.
Option Strict Off
Option Explicit On

Imports TormeVex.GeneralMath
Imports WeltaRia.PKLibrary.SharedLibrary.CalcComLengthHelpers
Imports WeltaRia.ExtractionData
Imports WeltaRia.PKLibrary.SharedLibrary.ComponentModification

Partial Public Class BillOfMaterials_Frame_Sash
    Inherits VSAPKLibrary

    ''' <summary>
    ''' Expects oSegs to describe the frame perimeter of oWindow. Parts land in oAssembly in
    ''' creation order. Several steps below rely on the part just created being the last entry of
    ''' oAssembly.Parts.
    ''' </summary>
    Private Sub CreateBOMParts_VistaLuxeDirectSet_Frame(ByVal oWindow As AWindow, ByVal oAssembly As CommonLibrary.MultilevelBom, _
                                                        ByVal oSegs() As CompSegment)

        ' oCommon supplies the first window in its Windows collection, which most geometry-based
        ' part calls below are built against, while the threshold is built against oWindow itself.
        Dim oCommon As VSACommon = oWindow.ParentCommon

        ' The sub-mull group and its interior mull casing map are used only when a threshold is
        ' placed at the sill. The map decides where the threshold ends beside a neighbouring mull.
        ' The group's window IDs also feed the frame-leg overlap search.
        Dim oSMG As MullHelpers.SubMullGroup = MullHelpers.GetSMGFromWindow(oWindow)
        Dim dictMullCasings As Dictionary(Of Mull, CommonConstants.MilenixInteriorMullCasingInfo) = _
            CSSharedFunctions.GetInteriorMullCasingInfo(oSMG)

        ' The sill offset is the negated custom value. Nearly every settings call adds it to the
        ' top exterior offset, and the quantity counts add it to the length of side segments. A
        ' value of exactly zero selects the threshold path at the sill instead of the separate
        ' VistaLuxe sill routine.
        Dim dOffsetAtSill As Single = -CSSharedFunctions.CustomValue("ReturnFloorSillOffset", oWindow.ParentCommon, oWindow)

        Dim strValueJambType As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, _
            "Unit", "Frame Style", True)
        Dim strValueStopProfile As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, _
            "Unit", "Stop Profile", True)
        Dim strValueGlassThick As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, _
            "Glass", "Glass Thickness", True)
        Dim strValueFracGlassThick As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, _
            "Glass", "Fractional Glass Thickness", True)
        ' The fractional glass thickness becomes a number used by the glass class test, the
        ' new-style extrusion test and the stop widths. Every test below treats only values above
        ' zero as a real thickness, so a zero result means none applies.
        Dim dNumberGlassThick As Single = CommonConstants.Frac2Num(strValueFracGlassThick)
        Dim strValueGlass As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, _
            "Glass", "Glass", True)
        ' The nailing fin answer comes from the wrapping of the first window in the common
        ' collection, not from oWindow. Every unit under that common therefore sees the same value
        ' here.
        Dim strValueNailingFin As String = CSSharedFunctions.GetQuestionCurrentBackEndValue( _
            oCommon.Windows(0).ParentWrapping, "Casing-Jambs-Trim", "Nailing Fin", True)

        Dim strInteriorBarProfile As String = String.Empty
        ' Both the question and its current answer are checked before the display name is read. A
        ' grille without an interior bar profile leaves the string empty, so none of the
        ' triangular stop variants is chosen.
        If Not oWindow.Grilleapp.Questions("Bar Profile - Interior") Is Nothing AndAlso Not oWindow.Grilleapp.Questions("Bar Profile - Interior").CurrentAnswer Is Nothing Then
            strInteriorBarProfile = oWindow.Grilleapp.Questions("Bar Profile - Interior").CurrentAnswer.DisplayName
        End If

        ' These flags classify the unit and its glass; together with the vintage they pick nearly
        ' every part number in the loop.
        Dim b118ThickDBL As Boolean = CSSharedFunctions.CC_Is118ThickDBL(oWindow)
        Dim bVistaLuxeWoodCore As Boolean = CSSharedFunctions.CC_IsVistaLuxeWoodCore(oWindow)
        ' Both flags start False and nothing in this method sets them. Every branch that needs one
        ' of them runs only if the flag is True.
        Dim bVistaLuxeEurocore As Boolean = False
        Dim bVistaLuxeSuperSaw As Boolean = False
        Dim strValueVintage As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, _
            "Unit", "Vintage", True)
        Dim bVistaLuxe2Core As Boolean = IsVistaLuxe2Core(oWindow)
        Dim bRH As Boolean = CSSharedFunctions.CC_IsRadiusHead(oWindow)
        Dim bGeometric As Boolean = CSSharedFunctions.CC_IsGeometric(oWindow)
        Dim bGlass3Lite As Boolean = False
        Dim bGlass1Lite As Boolean = False
        ' In Visual Basic, And binds tighter than Or, so the single test reads "named single, or
        ' contains Single, or thickness above 0 and below 0.5". Triple is checked first. A
        ' fractional 1-1/8 gives 1.125 and marks three lites; 3/8 gives 0.375 and marks one lite.
        ' Values from 0.5 through 1 set neither flag unless the names do.
        If strValueGlassThick = "Triple Glazed" Or strValueGlass.Contains("Triple") Or dNumberGlassThick > 1 Then
            bGlass3Lite = True
        ElseIf strValueGlassThick = "Single Glazed" Or strValueGlass.Contains("Single") Or dNumberGlassThick > 0 And dNumberGlassThick < 0.5 Then
            bGlass1Lite = True
        End If

        Dim bLamGlass As Boolean = False
        ' Every glass sub-unit is checked. Any one of the four listed laminated types marks the
        ' whole frame as laminated, and there is no way to clear the flag once set. The flag later
        ' steers the corner base, corner cover, corner interior stop and interior stop choices.
        For Each oWin As AWindow In CommonConstants.FindSubUnits(oWindow, "Glass")
            Dim strValueGlassType As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWin, _
                "Glass", "Glass Type", True)
            Select Case strValueGlassType
                Case "Lami43", "Lami43-TE", "Lami56", "Lami56-TE"
                    bLamGlass = True
            End Select
        Next oWin

        ' This single list is handed to every part-creation call in the method. Each section
        ' appends the instructions its part needs just before the call that consumes them. Moving
        ' a call away from its Add lines changes which instructions travel with that part.
        Dim oInstrList As New CommonLibrary.MultilevelBomInstructionList

        ' The frame sequence code is passed to every part added by lookup.
        Dim strSequenceCodeFrame As String = CSSharedFunctions.CustomString("ReturnProductSequenceCodeFrame", _
            oWindow.ParentCommon, oWindow)
        ' This call must come before the reads below, which take the species, color and finish
        ' values back out of oAssembly's instructions. A missing instruction is handed to
        ' GetInstructionValues as whatever the indexer returns.
        AddSpeciesFinishAssemblyInstructions_Frames_All(oWindow, oAssembly)

        Dim strValueFrameSpecies As String = GetInstructionValues(oAssembly.Instructions("Frame Species"))
        Dim strValueInteriorSpecies As String = GetInstructionValues(oAssembly.Instructions("Interior Species"))
        Dim strValueExteriorSpecies As String = GetInstructionValues(oAssembly.Instructions("Exterior Species"))
        Dim strValueExteriorColor As String = GetInstructionValues(oAssembly.Instructions("Exterior Color"))
        Dim strValueFinishType As String = GetInstructionValues(oAssembly.Instructions("Finish Type"))

        ' The exterior details feed the nosing and the corner cover. The interior finish supplies
        ' the Color instruction for the interior stops, the corner interior stop and the
        ' threshold.
        Dim oExteriorStructure As CSSharedFunctions.MilenixSpeciesFinishColorInfo = CSSharedFunctions.GetSpeciesFinishColorDescription(oWindow, "Frame", "Exterior", True)
        Dim oInteriorStructure As CSSharedFunctions.MilenixSpeciesFinishColorInfo = CSSharedFunctions.GetSpeciesFinishColorDescription(oWindow, "Frame", "Interior", True)

        Dim strMilenixColorCode As String = oExteriorStructure.ColorCode
        Dim strColorAbbreviation As String = oExteriorStructure.ColorAbbreviation
        Dim strColorQA As String = oExteriorStructure.Color_QA
        Dim strColorInt As String = oInteriorStructure.ColorFinish

        Dim strColorExt As String = oExteriorStructure.ColorFinish

        ' All four mull lists are scanned, not only top and bottom. A field mull WOD on any side
        ' raises the field flag, and a factory mull WOD raises the factory flag. When both are
        ' present, the interior stops are tagged for a field mull because that test comes first.
        Dim bHorizontalFieldMullWOD As Boolean = False
        Dim bHorizontalFactoryMullWOD As Boolean = False
        Dim oMullList As MullList = New MullList
        oMullList.AddRange(oWindow.TopMulls)
        oMullList.AddRange(oWindow.BottomMulls)
        oMullList.AddRange(oWindow.LeftMulls)
        oMullList.AddRange(oWindow.RightMulls)
        For Each oM As Mull In oMullList
            If oM.MullType = MullTypes.FieldMullWOD Then
                bHorizontalFieldMullWOD = True
            End If
            If oM.MullType = MullTypes.FactoryMullWOD Then
                bHorizontalFactoryMullWOD = True
            End If
        Next oM

        ' Miter data is fetched only when at least one side is mitered. Otherwise the corner type
        ' stays empty and the angle and bevel stay zero, which keeps every cut-angle, corner-part
        ' and projection-key branch in the loop from firing.
        Dim bMiteredCornerOnLeftSide As Boolean = CSSharedFunctions.CC_IsMiteredCornerOnLeftSide(oWindow)
        Dim bMiteredCornerOnRightSide As Boolean = CSSharedFunctions.CC_IsMiteredCornerOnRightSide(oWindow)
        Dim strMiteredCornerType As String = String.Empty
        If bMiteredCornerOnLeftSide Or bMiteredCornerOnRightSide Then
            ' The corner type is taken only when the windowset dimension exists, has an answer and
            ' is visible. Otherwise it stays empty, and later exact comparisons against the post
            ' and no-post names fail.
            Dim ocb As Dimension = oWindow.ParentWindowset.Dimensions("Corner Connection Type")
            If Not ocb Is Nothing AndAlso Not ocb.CurrentAnswer Is Nothing AndAlso ocb.Visible Then
                strMiteredCornerType = ocb.CurrentAnswer.BackendName
            End If
        End If

        Dim bInvertedCornerSpread As Boolean = False
        If bMiteredCornerOnLeftSide Or bMiteredCornerOnRightSide Then
            bInvertedCornerSpread = CSSharedFunctions.Corner_ReturnIsInvertedCorner(oWindow.ParentWindowset)
        End If
        Dim dMiteredCornerAngle As Single = 0
        Dim dMiteredCornerBevel As Single = 0
        If bMiteredCornerOnLeftSide Or bMiteredCornerOnRightSide Then
            ' The unit angle is compared exactly against 90 and 135 below to pick corner parts and
            ' keys. The bevel goes to the bevel and edge angle helper for each segment end that
            ' meets the miter.
            dMiteredCornerAngle = CSSharedFunctions.GetMiteredCornerInfo_UnitAngle(oWindow)
            dMiteredCornerBevel = CSSharedFunctions.GetMiteredCornerInfo_UnitBevel(oWindow)
        End If

        ' A loose post kit is needed when a mitered side also carries a field mull WOD. Only the
        ' mulls on the mitered side count. The flag adds loose-kit instructions to corner and
        ' glazing parts and one extra stop holder clip per qualifying segment.
        Dim bLoosePostKit As Boolean = False
        If bMiteredCornerOnLeftSide Then
            For Each oM As Mull In oWindow.LeftMulls
                If oM.MullType = MullTypes.FieldMullWOD Then bLoosePostKit = True
            Next oM
        End If
        If bMiteredCornerOnRightSide Then
            For Each oM As Mull In oWindow.RightMulls
                If oM.MullType = MullTypes.FieldMullWOD Then bLoosePostKit = True
            Next oM
        End If

        ' These running totals span all segments. After the loop each positive total becomes a
        ' single hardware line, so those items appear once per frame rather than once per segment.
        Dim nConnectionBarbQty As Integer = 0
        Dim nStopHolderConnectBarbQty As Integer = 0
        Dim nStopHolderInteriorClipQty As Integer = 0
        Dim nStopHolderTripleClipQty As Integer = 0
        Dim nGlazingBracketScrewQty As Integer = 0
        Dim bDeepProfile As Boolean = False
        Dim nSpadeQty As Integer = 0
        Dim nScrewQty As Integer = 0

        ' The array is passed ByVal, so assigning the rotated copy changes only this method's
        ' reference. Every later lookup uses the rotated order, including the wrap-around
        ' neighbour indices, the join lists and the temp parts.
        oSegs = CSSharedFunctions.RotateCompSegments(oSegs)
        Dim colGeoBomJoinCW As List(Of String) = New List(Of String)
        Dim colGeoBomJoinCCW As List(Of String) = New List(Of String)
        ' Fills the two join lists from the rotated segments. Both lists are read by the same
        ' index as oSegs, so they must be built after the rotation and hold one entry per segment.
        CreatePartGeoBom_CombineGeoBomParts_GetInfo(oSegs, colGeoBomJoinCW, colGeoBomJoinCCW)

        Dim strPartID As String = String.Empty
        Dim strPartNumber As String = String.Empty
        Dim strKeyPartNumber As String = String.Empty
        Dim strPartDescription As String = String.Empty
        Dim oCompSettings As CompSettings = Nothing
        Dim dMyAssemblyQty As Single = 0
        Dim dPartQty As Single = 0
        ' Each segment sees its neighbours with wrap-around. In a four-segment frame, segment 0
        ' takes segment 3 as its CW neighbour and segment 1 as its CCW neighbour, and segment 3
        ' takes segment 0 as CCW. The orientation names of the segment and its neighbours drive
        ' every part choice below.
        For nCounter As Integer = 0 To oSegs.Length - 1
            Dim oSeg As CompSegment = oSegs(nCounter)
            Dim strJoinType As String = oSeg.Orientation.ToString
            Dim nCW_Idx As Integer = nCounter - 1
            If nCW_Idx < 0 Then nCW_Idx = oSegs.Length - 1
            Dim oSegCW As CompSegment = oSegs(nCW_Idx)
            Dim strJoinTypeCW As String = oSegCW.Orientation.ToString
            Dim nCCW_Idx As Integer = nCounter + 1
            If nCCW_Idx > oSegs.Length - 1 Then nCCW_Idx = 0
            Dim oSegCCW As CompSegment = oSegs(nCCW_Idx)
            Dim strJoinTypeCCW As String = oSegCCW.Orientation.ToString
            ' The per-segment join values are attached only when non-empty. The jamb and stops
            ' take the CCW value and the nosing takes the CW value, each under the
            ' GeoBomSegJoinCWIndex key.
            Dim strGeoBomSegJoinCW As String = colGeoBomJoinCW(nCounter)
            Dim strGeoBomSegJoinCCW As String = colGeoBomJoinCCW(nCounter)

            ' These values are declared inside the loop, so each segment starts from zero. Within
            ' one segment the sections reuse and overwrite them, so each part sets every value it
            ' passes before its settings call.
            Dim dOffsetToCenter As Single = 0
            Dim dOffsetTop As Single = 0
            Dim dOffsetLeft As Single = 0
            Dim dOffsetBottom As Single = 0
            Dim dOffsetRight As Single = 0
            Dim dOffsetExtTop As Single = 0
            Dim dOffsetExtLeft As Single = 0
            Dim dOffsetExtBottom As Single = 0
            Dim dOffsetExtRight As Single = 0
            Dim dOversizeTop As Single = 0
            Dim dOversizeLeft As Single = 0
            Dim dOversizeBottom As Single = 0
            Dim dOversizeRight As Single = 0
            Dim dOffset As Single = 0
            Dim dOffsetExt As Single = 0
            Dim dSideOffset As Single = 0
            Dim dAtPartWidth As Single = 0
            Dim dPartMaterialThickness As Single = 0
            Dim bCutAngle1 As Boolean = False
            Dim bCutAngle2 As Boolean = False
            ' A cut angle marks a head or sill end that meets a mitered side. Angle 1 is the end
            ' whose CW neighbour is the mitered side: head beside a mitered left, or sill beside a
            ' mitered right. Angle 2 is the end whose CCW neighbour is: sill beside a mitered
            ' left, or head beside a mitered right. Since And binds tighter than Or, each line
            ' forms one complete case.
            If bMiteredCornerOnLeftSide And strJoinType = "Head" And strJoinTypeCW = "LeftSide" _
            Or bMiteredCornerOnRightSide And strJoinType = "Sill" And strJoinTypeCW = "RightSide" Then
                bCutAngle1 = True
            ElseIf bMiteredCornerOnLeftSide And strJoinType = "Sill" And strJoinTypeCCW = "LeftSide" _
            Or bMiteredCornerOnRightSide And strJoinType = "Head" And strJoinTypeCCW = "RightSide" Then
                bCutAngle2 = True
            End If

            ' The mitered side segments get no jamb, nosing, stops or joint count. On the right
            ' side they get the corner post and double spade parts instead.
            Dim bLeftSideANDMitered As Boolean = False
            Dim bRightSideANDMitered As Boolean = False
            If bMiteredCornerOnLeftSide And strJoinType = "LeftSide" Then
                bLeftSideANDMitered = True
            End If
            If bMiteredCornerOnRightSide And strJoinType = "RightSide" Then
                bRightSideANDMitered = True
            End If

            ' Joints are counted once per segment at its end, skipping the mitered sides and any
            ' angle-2 end beside them. An end angle that equals 90 degrees after conversion counts
            ' a spade, which later sets the wood-core corner key quantity. Any other angle counts
            ' a screw.
            If Not (bLeftSideANDMitered Or bRightSideANDMitered Or bCutAngle2) Then
                If CommonConstants.SinglesAreEqual(SharedLibrary.MathHelpers.ConvertRadiansToDegrees(oSeg.JoineryEndAngle), 90) Then
                    '90deg
                    nSpadeQty += 1
                Else
                    'anything other than 90deg
                    nScrewQty += 1
                End If
            End If

            Dim bNewStyleExtrusion As Boolean = False
            ' The new-style extrusion applies only to wood core frames. A radius head may use it
            ' only at its sill, and single-lite glass never. A fractional glass thickness must be
            ' absent or exactly 7/8 or 1-3/8. For example, a fractional thickness of 1 makes the
            ' flag False.
            If bVistaLuxeWoodCore And Not (bRH And strJoinType <> "Sill") And Not bGlass1Lite And Not (dNumberGlassThick > 0 And Not (dNumberGlassThick = 7 / 8 Or dNumberGlassThick = 1 + 3 / 8)) Then
                bNewStyleExtrusion = True
            End If

            ' Non wood core frames get a vinyl sub frame on every segment, mitered sides included.
            ' Wood core frames get a wood perimeter jamb on every segment except a mitered side.
            If Not bVistaLuxeWoodCore Then
                ''Sub Frame
                strPartID = "Sub Frame"
                strPartDescription = CSSharedFunctions.BOM_CreatePartDescription(strPartID, String.Empty, String.Empty, strJoinType, False)

                ' The 2-core sub frame uses only the sill offset at the top exterior and takes a
                ' rounding group computed for this segment. The other core style takes its four
                ' exterior offsets from the old core offset helper.
                If bVistaLuxe2Core Then

                    strPartNumber = "B5336"
                    oInstrList.Add(New CommonLibrary.MultilevelBomInstruction("Wood/Extrusion Length Rounding Group", _
                        GetVistaLuxeSuperSawFrameAdd(oWindow, oSeg)))
                    CSSharedFunctions.CreatePartGeoBOM_GetCompSettings(0.875, 0.875, 0.875, 0.875, dOffsetAtSill, 0, 0, 0, _
                        "", "", "", "", "", "", "", "", "", "", "", "", "", "", oCompSettings)
                Else
                    strPartNumber = "B5334"
                    GetVistaLuxeCorePartOffsets_Old(oWindow, dOffsetExtTop, dOffsetExtLeft, dOffsetExtBottom, dOffsetExtRight)
                    CSSharedFunctions.CreatePartGeoBOM_GetCompSettings(0.875, 0.875, 0.875, 0.875, dOffsetExtTop + dOffsetAtSill, _
                        dOffsetExtLeft, dOffsetExtBottom, dOffsetExtRight, _
                        "", "", "", "", "", "", "", "", "", "", "", "", "", "", oCompSettings)
                End If

                ' The sub frame is created with no bevel copy, even on a mitered frame, since no
                ' end codes or bevel instructions are set for it.
                CSSharedFunctions.CreatePartGeoBOM_CreatePart(strPartDescription, strPartNumber, "Vinyl Extrusion", _
                    strPartID, 0, oCompSettings, oCommon.Windows(0), oAssembly, oSegs, oSeg, _
                    oInstrList)

            ElseIf Not (bLeftSideANDMitered Or bRightSideANDMitered) Then
                ''Perimeter Jamb
                strPartID = "Perimeter Jamb"
                strPartDescription = CSSharedFunctions.BOM_CreatePartDescription(strPartID, strValueExteriorSpecies, String.Empty, strJoinType, False)

                ' Exterior side offsets are reset to zero for each jamb and change only when the
                ' unit has a mitered side. A square frame keeps zero at both ends.
                dOffsetExtLeft = 0
                dOffsetExtRight = 0

                dPartMaterialThickness = 0
                dAtPartWidth = 0

                ' The jamb number depends on the frame style, on whether the vintage is Pre-#1116,
                ' and on the new-style extrusion flag. Material thickness and at-part width are
                ' set only to feed the mitered side offset helper.
                If strValueJambType = "Accent Match Casement/Awning" Then
                    Select Case strValueVintage
                        Case "Pre-#1116"
                            If bNewStyleExtrusion Then
                                strPartNumber = "2931" ' #2931 Frame ASM with Accent Grooves (New Shape, 2" x 78 mm/ 3-9/16" )
                            Else
                                strPartNumber = "2929" ' #2929 Frame ASM with Accent Grooves (Original Shape, 2" x 78 mm/ 3-9/16" / 4)
                            End If
                        Case Else
                            If bNewStyleExtrusion Then
                                strPartNumber = "2935" ' #2935 Frame ASM with Accent Grooves (New Shape, 2" x 78 mm/ 3-9/16" )
                            Else
                                strPartNumber = "2933" ' #2933 Frame ASM with Accent Grooves (Original Shape, 2" x 78 mm/ 3-9/16" / 4)
                            End If
                    End Select
                    ' Accent Match Casement/Awning uses thickness 3.375 and at-part width -0.46875
                    ' (-15/32).
                    dPartMaterialThickness = 3.375
                    dAtPartWidth = -0.46875

                Else
                    Select Case strValueVintage
                        Case "Pre-#1116"
                            If bNewStyleExtrusion Then
                                strPartNumber = "2930" ' #2930 Frame ASM with Accent Grooves (New Shape, 2.125" x 78 mm/ 3-9/16")
                            Else
                                strPartNumber = "2928" ' #2928 Frame ASM with Accent Grooves (Original Shape, 2.125" x 78 mm/ 3-9/16")
                            End If
                        Case Else
                            If bNewStyleExtrusion Then
                                strPartNumber = "2934" ' #2934 Frame ASM with Accent Grooves (New Shape, 2.355"  x 78 mm/ 3-11/16" )
                            Else
                                strPartNumber = "2932" ' #2932 Frame ASM with Accent Grooves (Original Shape, 2.355"  x 78 mm/ 3-11/16 )
                            End If
                    End Select
                    ' The other frame styles use thickness 3.78125 and at-part width -0.0625.
                    ' Accent Plus and Accent 2.0 deepen the width to -7/16, which is -0.4375.
                    dPartMaterialThickness = 3.78125
                    dAtPartWidth = -0.0625
                    If strValueJambType = "Accent Plus" Or strValueJambType = "Accent 2.0" Then
                        dAtPartWidth = -7 / 16
                    End If
                End If

                ' Whenever a side of the unit is mitered, every jamb segment takes the helper's
                ' offset on that side, not only the head and sill ends that meet the miter.
                If bMiteredCornerOnLeftSide Then
                    dOffsetExtLeft = CSSharedFunctions.GetMiteredCornerInfo_SideOffset(oWindow, dPartMaterialThickness, dAtPartWidth)
                End If

                If bMiteredCornerOnRightSide Then
                    dOffsetExtRight = CSSharedFunctions.GetMiteredCornerInfo_SideOffset(oWindow, dPartMaterialThickness, dAtPartWidth)
                End If

                ' The jamb is marked as a non-visible part and carries the exterior species.
                oInstrList.Add(New CommonLibrary.MultilevelBomInstruction("Species", strValueExteriorSpecies))
                oInstrList.Add(New CommonLibrary.MultilevelBomInstruction("Non-Visible Part", "True"))

                ' A miter end gets bevel and edge angle instructions for its angled end and the
                ' CNC corner rounding group. A geometric frame end that is not at a miter gets the
                ' geometric rounding group instead. Square frames get neither.
                If bCutAngle1 Then

                    oInstrList.AddRange( _
                    AddBevelAndEdgeAngleInstructions(dMiteredCornerBevel, 0))

                    oInstrList.Add(New CommonLibrary.MultilevelBomInstruction("Wood/Extrusion Length Rounding Group", _
                                                                              "CNC Corner"))

                ElseIf bCutAngle2 Then

                    oInstrList.AddRange( _
                    AddBevelAndEdgeAngleInstructions(0, dMiteredCornerBevel))

                    oInstrList.Add(New CommonLibrary.MultilevelBomInstruction("Wood/Extrusion Length Rounding Group", _
                                                                              "CNC Corner"))

                ElseIf bGeometric Then

                    oInstrList.Add(New CommonLibrary.MultilevelBomInstruction("Wood/Extrusion Length Rounding Group", _
                                                                              "Geometric Extruded/Clad Frame"))

                End If

                ' Structure end codes are set only when the unit has a mitered side. Sides take SD
                ' in both slots, the head takes HD in the head slot and the sill takes SL in the
                ' sill slot. With no miter, all codes stay empty.
                Dim strStructureEndsHD As String = String.Empty
                Dim strStructureEndsSJ As String = String.Empty
                If bMiteredCornerOnLeftSide Or bMiteredCornerOnRightSide Then
                    Select Case strJoinType
                        Case "LeftSide", "RightSide"
                            strStructureEndsHD = "SD"
                            strStructureEndsSJ = "SD"
                        Case "Head"
                            strStructureEndsHD = "HD"
                        Case "Sill"
                            strStructureEndsSJ = "SL"
                    End Select
                End If

                If strGeoBomSegJoinCCW <> "" Then
                    oInstrList.Add(New CommonLibrary.MultilevelBomInstruction("GeoBomSegJoinCWIndex", strGeoBomSegJoinCCW))
                End If

                ' All four edge offsets are 0.875. The top exterior offset is only the sill
                ' offset, and the side exterior offsets come from the miter helper or stay zero.
                CSSharedFunctions.CreatePartGeoBOM_GetCompSettings(0.875, 0.875, 0.875, 0.875, _
                                                             0 + dOffsetAtSill, dOffsetExtLeft, 0, dOffsetExtRight, _
                                                             "", "", "", strStructureEndsHD, "", "", "", "", "", "", _
                                                             strStructureEndsSJ, "", "", "", oCompSettings)

                ' The returned flag tells whether the jamb was created. The bevel copy below runs
                ' only then.
                If CSSharedFunctions.CreatePartGeoBOM_CreatePart(strPartDescription, strPartNumber, "Wood Part", _
                    strPartID, 0, oCompSettings, oCommon.Windows(0), oAssembly, oSegs, oSeg, _
                    oInstrList) Then

                    ' For a miter end, the jamb is built again in a throwaway assembly with every
                    ' end code filled in. The temp part's "Cut Angle 1" or "Cut Angle 2" value
                    ' then replaces the real jamb's value. The copy happens only when both parts
                    ' carry that instruction.
                    Dim strBevelValue As String = ""
                    If bCutAngle1 Then
                        strBevelValue = "Cut Angle 1"
                    ElseIf bCutAngle2 Then
                        strBevelValue = "Cut Angle 2"
                    End If

                    If strBevelValue <> "" Then
                        Dim oMLB_TempAssembly As CommonLibrary.MultilevelBom

                        oMLB_TempAssembly = New CommonLibrary.MultilevelBom("Temp Asssembly", 1)
                        CSSharedFunctions.CreatePartGeoBOM_GetCompSettings(0.875, 0.875, 0.875, 0.875, _
                                                                     0 + dOffsetAtSill, dOffsetExtLeft, 0, dOffsetExtRight, _
                                                                     "HD", "HD", "HD", "HD", "HD", "HD", "HD", "HD", "SL", "SL", "SL", "SL", "HD", "SL", oCompSettings)

                        If CSSharedFunctions.CreatePartGeoBOM_CreatePart("Temp", "Temp", "Temp", "Temp", 0, oCompSettings, _
                            oCommon.Windows(0), oMLB_TempAssembly, oSegs, oSeg, oInstrList) Then

                            ' Parts.Count - 1 takes the newest part in each assembly. This depends
                            ' on nothing else being added to oAssembly between the real call and
                            ' the copy.
                            If Not oAssembly.Parts(oAssembly.Parts.Count - 1).Instructions(strBevelValue) Is Nothing AndAlso _
                                Not oMLB_TempAssembly.Parts(oMLB_TempAssembly.Parts.Count - 1).Instructions(strBevelValue) Is Nothing Then
                                oAssembly.Parts(oAssembly.Parts.Count - 1).Instructions(strBevelValue).Value = _
                                    oMLB_TempAssembly.Parts(oMLB_TempAssembly.Parts.Count - 1).Instructions(strBevelValue).Value
                            End If
                        End If
                    End If
                End If
            End If

            ' Corner post parts come only from the mitered right side's segment, so a post corner
            ' is listed once per unit.
            If bRightSideANDMitered Then
                If strMiteredCornerType = "Mitered Corner w/ Post" Then
                    strPartID = "Corner Base"
                    strPartDescription = CSSharedFunctions.BOM_CreatePartDescription(strPartID, strValueExteriorSpecies, String.Empty, _
                        String.Empty, False)
                    ' The part number stays 9999 when the miter angle is neither 90 nor 135. The
                    ' insulating-glass variant is chosen when the frame is three-lite, laminated
                    ' or b118ThickDBL.
                    strPartNumber = "9999"

                    If bGlass3Lite Or bLamGlass Or b118ThickDBL Then
                        If dMiteredCornerAngle = 90 Then
                            strPartNumber = "1095" '1095 Cor. Base .78", 3.875" Vinyl, 1-1/2" Beveled Interior Stop APD A Heights/ Insulating Glass/Solid 45 deg
                        ElseIf dMiteredCornerAngle = 135 Then
                            strPartNumber = "1113" '1113 Cor. Base .78", 3.875" Vinyl, 1-1/2" Beveled Interior Stop APD A Heights/ Insulating Glass/Solid 67 deg
                        End If
                    Else
                        If dMiteredCornerAngle = 90 Then
                            strPartNumber = "1094" '1094 Cor. Base .78", 3.875" Vinyl, 1-1/2" Beveled Interior Stop APD A Heights/Sgl. Pane/Solid 45 deg
                        ElseIf dMiteredCornerAngle = 135 Then
                            strPartNumber = "1112" '1112 Cor. Base .78", 3.875" Vinyl, 1-1/2" Beveled Interior Stop APD A Heights/Sgl. Pane/Solid 67 deg
                        End If
                    End If

                    ' The corner base uses one offset at both top and bottom: -0.828125 for
                    ' Pre-#1116 and -15/16 (-0.9375) otherwise.
                    If strValueVintage = "Pre-#1116" Then
                        dOffsetExtBottom = -0.828125
                        dOffsetExtTop = dOffsetExtBottom
                    Else
                        dOffsetExtBottom = -15 / 16
                        dOffsetExtTop = dOffsetExtBottom
                    End If

                    ' The base takes the exterior species, and the loose kit flag only when a
                    ' field mull WOD sits on a mitered side.
                    oInstrList.Add(New CommonLibrary.MultilevelBomInstruction("Species", strValueExteriorSpecies))

                    If bLoosePostKit Then
                        oInstrList.Add(New CommonLibrary.MultilevelBomInstruction("Loose Corner Post Kit", "Yes"))
                    End If

                    ' The base has zero edge offsets and the vintage offset at the top and bottom
                    ' exterior, with the sill offset added on top. All end codes are HD or SL.
                    CSSharedFunctions.CreatePartGeoBOM_GetCompSettings(0, 0, 0, 0, _
                                                                 dOffsetExtTop + dOffsetAtSill, 0, _
                                                                 dOffsetExtBottom, 0, "HD", _
                                                                 "HD", "HD", "HD", "HD", "HD", _
                                                                 "HD", "HD", "SL", "SL", "SL", "SL", _
                                                                 "HD", "SL", oCompSettings)

                    CSSharedFunctions.CreatePartGeoBOM_CreatePart(strPartDescription, strPartNumber, "Wood Part", _
                        strPartID, 0, oCompSettings, oCommon.Windows(0), oAssembly, oSegs, oSeg, _
                        oInstrList)


                    ' The cover number depends on glass class, vintage and angle. On Pre-#1116 the
                    ' single-pane 135 degree case uses BU142, the same as the insulating case. On
                    ' later vintages BU152 serves both glass classes at 135 degrees.
                    strPartID = "Corner Cover"
                    strPartDescription = CSSharedFunctions.BOM_CreatePartDescription(strPartID, String.Empty, strValueExteriorColor, _
                        String.Empty, False)
                    strPartNumber = "9999"
                    If bGlass3Lite Or bLamGlass Or b118ThickDBL Then
                        If strValueVintage = "Pre-#1116" Then
                            If dMiteredCornerAngle = 90 Then
                                strPartNumber = "BU128" ' BU128 Bot. Clr. Rear Cov. 2.895" Large Fin 3-6/8" Vinyl, 1-1/2" Beveled Stop Frame Ends/Insulating Glass/Solid 45deg MCM 1trap compatiable
                            ElseIf dMiteredCornerAngle = 135 Then
                                strPartNumber = "BU142" ' BU142 Bot. Clr. Rear Cov. 2.895" Large Fin 3-6/8" Vinyl, 1-1/2" Beveled Stop Frame Ends/Insulating Glass/Solid 67.5deg
                            End If
                        Else    'New Vintage
                            If dMiteredCornerAngle = 90 Then
                                strPartNumber = "BU150" ' BU150 Bot. Clr. Rear Cov. 2.895" Large Fin 3-6/8" Vinyl, 1-1/2" Beveled Stop Frame Ends/Insulating Glass/Solid 45deg MCM 1trap compatiable Value Engineering (1 less facet compared to #1 cover due)
                            ElseIf dMiteredCornerAngle = 135 Then
                                strPartNumber = "BU152" ' BU152 Bot. Clr. Rear Cov. 2.895" Large Fin 3-6/8" Vinyl, 1-1/2" Beveled Stop Frame Ends/Insulating Glass/Solid 67.5deg Value Engineering (1 less facet compared to #1 cover due)
                            End If
                        End If
                    Else
                        If strValueVintage = "Pre-#1116" Then
                            If dMiteredCornerAngle = 90 Then
                                strPartNumber = "BU125" ' BU125 Bot. Clr. Rear Cov. 2.895" Large Fin 3-6/8" Vinyl, 1-1/2" Beveled Stop Frame Ends/Sgl. Pane/Solid 45deg MCM 1trap compatiable
                            ElseIf dMiteredCornerAngle = 135 Then
                                strPartNumber = "BU142" ' BU142 Bot. Clr. Rear Cov. 2.895" Large Fin 3-6/8" Vinyl, 1-1/2" Beveled Stop Frame Ends/Insulating Glass/Solid 67.5deg
                            End If
                        Else    'New Vintage
                            If dMiteredCornerAngle = 90 Then
                                strPartNumber = "BU151" 'BU151 Bot. Clr. Rear Cov.  2.895"  Large Fin  3-6/8"  Vinyl, 1-1/2" Beveled Stop Frame Ends/Sgl. Pane/Solid 45deg  MCM 1trap compatiable  Value Engineering (1 less facet compared to #1 cover due)
                            ElseIf dMiteredCornerAngle = 135 Then
                                strPartNumber = "BU152" 'BU152 Bot. Clr. Rear Cov.  2.895"  Large Fin  3-6/8"  Vinyl, 1-1/2" Beveled Stop Frame Ends/Insulating Glass/Solid 67.5deg  Value Engineering (1 less facet compared to #1 cover due)
                            End If
                        End If
                    End If

                    ' The cover takes the same exterior color set as the exterior nosing: color,
                    ' finish type, color code, abbreviation and QA color.
                    oInstrList.Add(New CommonLibrary.MultilevelBomInstruction("Color", strValueExteriorColor))
                    oInstrList.Add(New CommonLibrary.MultilevelBomInstruction("Finish Type", strValueFinishType))
                    oInstrList.Add(New CommonLibrary.MultilevelBomInstruction("Milenix Color Code", strMilenixColorCode))
                    oInstrList.Add(New CommonLibrary.MultilevelBomInstruction("Color Abbreviation", strColorAbbreviation))
                    oInstrList.Add(New CommonLibrary.MultilevelBomInstruction("Color_QA", strColorQA))

                    If bLoosePostKit Then
                        oInstrList.Add(New CommonLibrary.MultilevelBomInstruction("Loose Corner Post Kit", "Yes"))
                    End If

                    ' The cover and the corner interior stop both use -1.5546875 at top and bottom
                    ' exterior, with the sill offset added at the top.
                    CSSharedFunctions.CreatePartGeoBOM_GetCompSettings(0, 0, 0, 0, _
                       -1.5546875 + dOffsetAtSill, 0, _
                       -1.5546875, 0, "HD", "HD", "HD", _
                       "HD", "HD", "HD", "HD", "HD", "SL", _
                       "SL", "SL", "SL", "HD", "SL", oCompSettings)

                    CSSharedFunctions.CreatePartGeoBOM_CreatePart(strPartDescription, strPartNumber, "Aluminum Extrusion", _
                        strPartID, 0, oCompSettings, oCommon.Windows(0), oAssembly, oSegs, oSeg, _
                        oInstrList)

                    strPartNumber = "B5211"
                    ' The post connection barb is cut 3.25 shorter than the segment, so a 48 inch
                    ' side gives 44.75.
                    oInstrList.Add(New CommonLibrary.MultilevelBomInstruction("Cut Length", oSeg.CompLength - 3.25))

                    If bLoosePostKit Then
                        oInstrList.Add(New CommonLibrary.MultilevelBomInstruction("Loose Corner Post Kit", "Yes"))
                    End If

                    ' The barb is added by lookup rather than by geometry, with quantity 1 and the
                    ' cut length appended above.
                    CreatePartByLookup(oAssembly, "Vinyl Component", "B5211", "B5211", "Connection Barb", 1, "", "Connection Barb", _
                        strSequenceCodeFrame, oInstrList, Nothing)

                    strPartID = "Corner Interior Stop"
                    strPartDescription = CSSharedFunctions.BOM_CreatePartDescription(strPartID, strValueInteriorSpecies, _
                        String.Empty, String.Empty, False)
                    ' The corner interior stop follows the same glass class and angle split as the
                    ' base, and stays 9999 for other angles.
                    strPartNumber = "9999"
                    If bGlass3Lite Or bLamGlass Or b118ThickDBL Then
                        If dMiteredCornerAngle = 90 Then
                            strPartNumber = "1104" '1104 Cor. Base/ for Beveled Stop, Insulating Glass, Wrapped (solid 45) APD
                        ElseIf dMiteredCornerAngle = 135 Then
                            strPartNumber = "1115" '1115 Cor. Base/ for Beveled Stop, Insulating Glass, Wrapped (solid 67.5) APD
                        End If
                    Else
                        If dMiteredCornerAngle = 90 Then
                            strPartNumber = "1091" '1091 Cor. Base/ for Beveled Stop, Sgl. Pane, Wrapped (solid 45) APD
                        ElseIf dMiteredCornerAngle = 135 Then
                            strPartNumber = "1114" '1114 Cor. Base/ for Beveled Stop, Sgl. Pane, Wrapped (solid 67.5) APD
                        End If
                    End If

                    ' The corner interior stop takes the interior species and the interior color,
                    ' like the frame interior stops.
                    oInstrList.Add(New CommonLibrary.MultilevelBomInstruction("Species", strValueInteriorSpecies))
                    oInstrList.Add(New CommonLibrary.MultilevelBomInstruction("Color", strColorInt))

                    If bLoosePostKit Then
                        oInstrList.Add(New CommonLibrary.MultilevelBomInstruction("Loose Corner Post Kit", "Yes"))
                    End If

                    CSSharedFunctions.CreatePartGeoBOM_GetCompSettings(0, 0, 0, 0, _
                                                                     -1.5546875 + dOffsetAtSill, 0, _
                                                                     -1.5546875, 0, "HD", _
                                                                     "HD", "HD", "HD", "HD", "HD", _
                                                                     "HD", "HD", "SL", "SL", "SL", "SL", _
                                                                     "HD", "SL", oCompSettings)

                    CSSharedFunctions.CreatePartGeoBOM_CreatePart(strPartDescription, strPartNumber, "Wood Part", _
                        strPartID, 0, oCompSettings, oCommon.Windows(0), oAssembly, oSegs, oSeg, _
                        oInstrList)

                    If bLoosePostKit Then
                        oInstrList.Add(New CommonLibrary.MultilevelBomInstruction("Loose Corner Post Kit", "Yes"))
                    End If
                    ' Each post adds four corner post screws.
                    CreatePartByLookup(oAssembly, "Fastener", "BFS", "5154480", "Screw 8X2 #2 SQFH SS", 4, "", _
                        "Corner Post Screw", strSequenceCodeFrame, oInstrList, Nothing)

                End If

                'Cover Connectors DBLs:
                dPartQty = 1
                If CommonConstants.SinglesAreEqual(SharedLibrary.MathHelpers.ConvertRadiansToDegrees(oSeg.JoineryStartAngle), 90) Then
                    dPartQty += 1
                End If

                If bLoosePostKit Then
                    oInstrList.Add(New CommonLibrary.MultilevelBomInstruction("Loose Corner Kit", "Yes"))
                End If

                CreatePartByLookup(oAssembly, "Wood Part", "9842", "MadeToOrderDoubleSpade", "Double Spade", dPartQty, "", _
                    "Double Spade", strSequenceCodeFrame, oInstrList, Nothing)
                If bLoosePostKit Then
                    oInstrList.Add(New CommonLibrary.MultilevelBomInstruction("Loose Corner Kit", "Yes"))
                End If

                CreatePartByLookup(oAssembly, "Fastener", "BFS", "5153950", "Screw 8X3/4 #2 SQFH SS", dPartQty * 2, "", _
                    "Double Spade Screw", strSequenceCodeFrame, oInstrList, Nothing)

                ' Projection corner keys use the same one-or-two count. The number is picked by
                ' frame style family and angle, for example "Accent 90 Degree Projection Corner
                ' Key". Any other frame style leaves the key number empty, and no key is added.
                If dMiteredCornerAngle = 90 Or dMiteredCornerAngle = 135 Then
                    dPartQty = 1
                    If CommonConstants.SinglesAreEqual(SharedLibrary.MathHelpers.ConvertRadiansToDegrees(oSeg.JoineryStartAngle), 90) Then
                        dPartQty += 1
                    End If

                    strKeyPartNumber = String.Empty
                    strPartDescription = String.Empty
                    Select Case strValueJambType
                        Case "Accent Match Casement/Awning", "Accent Match Door"
                            strPartDescription = "Accent " & dMiteredCornerAngle & " Degree Projection Corner Key"
                            If dMiteredCornerAngle = 90 Then
                                strKeyPartNumber = "5156770"
                            ElseIf dMiteredCornerAngle = 135 Then
                                strKeyPartNumber = "1000000808"
                            End If
                        Case "Flush", "Accent Plus", "Accent 2.0"
                            strPartDescription = strValueJambType & " " & dMiteredCornerAngle & " Degree Projection Corner Key"
                            If dMiteredCornerAngle = 90 Then
                                strKeyPartNumber = "5157420"
                            ElseIf dMiteredCornerAngle = 135 Then
                                strKeyPartNumber = "1000000809"
                            End If
                    End Select

                    ' Other frame styles leave the key number empty, and no key part is created.
                    If strKeyPartNumber <> "" Then

                        If bLoosePostKit Then
                            oInstrList.Add(New CommonLibrary.MultilevelBomInstruction("Loose Corner Kit", "Yes"))
                        End If

                        CreatePartByLookup(oAssembly, "Hardware", "", strKeyPartNumber, _
                            strPartDescription, dPartQty, "", "Projection Corner Key", strSequenceCodeFrame, oInstrList, Nothing)
                    End If
                End If
            End If


            ' Exterior nosing goes on every segment except a mitered side, for both core styles.
            ' The number depends on wood core, vintage and frame style. It stays 9999 when the
            ' frame style is not listed.
            If Not (bLeftSideANDMitered Or bRightSideANDMitered) Then
                'Exterior Nosing
                strPartID = "Exterior Nosing"
                strPartDescription = CSSharedFunctions.BOM_CreatePartDescription(strPartID, String.Empty, strValueExteriorColor, _
                    strJoinType, False)
                strPartNumber = "9999"
                If bVistaLuxeWoodCore Then
                    If strValueVintage = "Pre-#1116" Then
                        Select Case strValueJambType
                            Case "Accent Match Casement/Awning"
                                strPartNumber = "BU915"
                            Case "Accent Match Door"
                                strPartNumber = "BU908"
                            Case "Accent Plus", "Accent 2.0"
                                strPartNumber = "BU909"
                            Case "Flush"
                                strPartNumber = "BU907"
                        End Select
                    Else
                        ' The deep profile flag is set for wood core frames not on Pre-#1116 and
                        ' for three of the non wood core styles. It makes the method add glazing
                        ' tape after the loop, and once set it stays set for the rest of the
                        ' frame.
                        bDeepProfile = True
                        Select Case strValueJambType
                            Case "Accent Match Casement/Awning"
                                strPartNumber = "BU931"
                            Case "Accent Match Door"
                                strPartNumber = "BU934"
                            Case "Accent Plus", "Accent 2.0"
                                strPartNumber = "BU932"
                            Case "Flush"
                                strPartNumber = "BU933"
                        End Select
                    End If
                Else
                    Select Case strValueJambType
                        Case "Accent Match Casement/Awning"
                            strPartNumber = "BU927"
                            bDeepProfile = True
                        Case "Accent Match Door"
                            strPartNumber = "BU908"
                        Case "Accent Plus", "Accent 2.0"
                            strPartNumber = "BU928"
                            bDeepProfile = True
                        Case "Flush"
                            strPartNumber = "BU925"
                            bDeepProfile = True
                    End Select
                End If

                ' The nosing carries the full exterior color set used by the corner cover.
                oInstrList.Add(New CommonLibrary.MultilevelBomInstruction("Color", strValueExteriorColor))
                oInstrList.Add(New CommonLibrary.MultilevelBomInstruction("Finish Type", strValueFinishType))
                oInstrList.Add(New CommonLibrary.MultilevelBomInstruction("Milenix Color Code", strMilenixColorCode))
                oInstrList.Add(New CommonLibrary.MultilevelBomInstruction("Color Abbreviation", strColorAbbreviation))
                oInstrList.Add(New CommonLibrary.MultilevelBomInstruction("Color_QA", strColorQA))

                ' The nosing choice runs in priority order: bevel instructions on a miter end,
                ' then the geometric rounding group, then a per-segment 2-core rounding group.
                ' Only the first match applies.
                If bCutAngle1 Then

                    oInstrList.AddRange(AddBevelAndEdgeAngleInstructions(dMiteredCornerBevel, 0))

                ElseIf bCutAngle2 Then

                    oInstrList.AddRange(AddBevelAndEdgeAngleInstructions(0, dMiteredCornerBevel))

                ElseIf bGeometric Then

                    oInstrList.Add(New CommonLibrary.MultilevelBomInstruction("Wood/Extrusion Length Rounding Group", _
                                                                                      "Geometric Extruded/Clad Frame"))

                ElseIf bVistaLuxe2Core Then
                    oInstrList.Add(New CommonLibrary.MultilevelBomInstruction("Wood/Extrusion Length Rounding Group", _
                                            GetVistaLuxeSuperSawFrameAdd(oWindow, oSeg)))
                End If

                ' Unlike the jamb and the stops, the nosing carries the CW join value.
                If strGeoBomSegJoinCW <> "" Then
                    oInstrList.Add(New CommonLibrary.MultilevelBomInstruction("GeoBomSegJoinCWIndex", strGeoBomSegJoinCW))
                End If
                ' The nosing uses 1.5625 on every edge, with only the sill offset at the top
                ' exterior. Its temp copy below repeats these numbers with the end codes filled
                ' in.
                CSSharedFunctions.CreatePartGeoBOM_GetCompSettings(1.5625, 1.5625, 1.5625, 1.5625, 0 + dOffsetAtSill, 0, 0, 0, _
                    "", "", "", "", "", "", "", "", "", "", "", "", "", "", oCompSettings)
                If CSSharedFunctions.CreatePartGeoBOM_CreatePart(strPartDescription, strPartNumber, "Aluminum Extrusion", _
                    strPartID, 0, oCompSettings, oCommon.Windows(0), oAssembly, oSegs, oSeg, _
                    oInstrList) Then

                    Dim strBevelValue As String = ""
                    If bCutAngle1 Then
                        strBevelValue = "Cut Angle 1"
                    ElseIf bCutAngle2 Then
                        strBevelValue = "Cut Angle 2"
                    End If

                    If strBevelValue <> "" Then
                        Dim oMLB_TempAssembly As CommonLibrary.MultilevelBom

                        oMLB_TempAssembly = New CommonLibrary.MultilevelBom("Temp Asssembly", 1)
                        CSSharedFunctions.CreatePartGeoBOM_GetCompSettings(1.5625, 1.5625, 1.5625, 1.5625, _
                           0 + dOffsetAtSill, 0, 0, 0, "HD", "HD", "HD", "HD", "HD", "HD", "HD", "HD", "SL", "SL", "SL", "SL", "HD", "SL", oCompSettings)

                        If CSSharedFunctions.CreatePartGeoBOM_CreatePart("Temp", "Temp", "Temp", "Temp", 0, oCompSettings, _
                            oCommon.Windows(0), oMLB_TempAssembly, oSegs, oSeg, oInstrList) Then

                            If Not oAssembly.Parts(oAssembly.Parts.Count - 1).Instructions(strBevelValue) Is Nothing AndAlso _
                                Not oMLB_TempAssembly.Parts(oMLB_TempAssembly.Parts.Count - 1).Instructions(strBevelValue) Is Nothing Then
                                oAssembly.Parts(oAssembly.Parts.Count - 1).Instructions(strBevelValue).Value = _
                                    oMLB_TempAssembly.Parts(oMLB_TempAssembly.Parts.Count - 1).Instructions(strBevelValue).Value
                            End If
                        End If
                    End If

                End If

                ' The nailing fin kerf filler is only for wood core frames with no nailing fin and
                ' the Pre-#1116 vintage. A segment gets it only if its side has no mull other than
                ' factory mulls. At the sill, mulls are gathered only when the sill offset is
                ' zero, so with a sill offset the sill gets the filler.
                If bVistaLuxeWoodCore And strValueNailingFin = "No" And strValueVintage = "Pre-#1116" Then

                    Dim bAddNailingKerfFiller As Boolean = True
                    Dim cSMO As MullList = New MullList
                    Select Case strJoinType
                        Case "Sill"
                            If dOffsetAtSill = 0 Then cSMO.AddRange(oWindow.BottomMulls)
                        Case "LeftSide"
                            cSMO.AddRange(oWindow.LeftMulls)
                        Case "Head"
                            cSMO.AddRange(oWindow.TopMulls)
                        Case "RightSide"
                            cSMO.AddRange(oWindow.RightMulls)
                    End Select

                    ' Any mull on that side that is not a factory mull cancels the filler. A side
                    ' with no mulls keeps it.
                    For Each om As Mull In cSMO
                        'Field Mull or SMO = Simi-unit
                        If om.MullType <> MullTypes.FactoryMull Then bAddNailingKerfFiller = False
                    Next om

                    If bAddNailingKerfFiller Then
                        'Nailing Fin Kerf Filler
                        strPartID = "Nailing Fin Kerf Filler"
                        strPartDescription = _
                            CSSharedFunctions.BOM_CreatePartDescription(strPartID, String.Empty, _
                                String.Empty, strJoinType, False)
                        strPartNumber = "BU314"
                        ' Every edge takes 9/32 (0.28125) and every exterior edge 3/64 (0.046875).
                        ' Thickness 13/32 and an at-part width of -25/32, or -37/32 for Accent
                        ' Plus and Accent 2.0, feed the miter offset.
                        dOffset = 9 / 32
                        dOffsetExt = 3 / 64
                        dOffsetToCenter = 0
                        dOffsetTop = dOffset
                        dOffsetLeft = dOffset
                        dOffsetBottom = dOffset
                        dOffsetRight = dOffset
                        dOffsetExtTop = dOffsetExt
                        dOffsetExtLeft = dOffsetExt
                        dOffsetExtBottom = dOffsetExt
                        dOffsetExtRight = dOffsetExt
                        dPartMaterialThickness = 13 / 32
                        dAtPartWidth = -25 / 32
                        If strValueJambType = "Accent Plus" Or strValueJambType = "Accent 2.0" Then
                            dAtPartWidth = -37 / 32
                        End If

                        ' On a mitered side the edge offset drops to zero and the exterior offset
                        ' comes from the miter helper. The stops and the stop holder follow the
                        ' same pattern.
                        If bMiteredCornerOnLeftSide Then
                            dOffsetLeft = 0
                            dOffsetExtLeft = CSSharedFunctions.GetMiteredCornerInfo_SideOffset(oWindow, dPartMaterialThickness, dAtPartWidth)
                        End If
                        If bMiteredCornerOnRightSide Then
                            dOffsetRight = 0
                            dOffsetExtRight = CSSharedFunctions.GetMiteredCornerInfo_SideOffset(oWindow, dPartMaterialThickness, dAtPartWidth)
                        End If

                        If bCutAngle1 Then
                            oInstrList.AddRange(AddBevelAndEdgeAngleInstructions(dMiteredCornerBevel, 0))
                        ElseIf bCutAngle2 Then
                            oInstrList.AddRange(AddBevelAndEdgeAngleInstructions(0, dMiteredCornerBevel))
                        End If

                        ' The filler is the only part here whose edge offsets all come from
                        ' variables, so its four exterior values already include the miter results
                        ' set above.
                        CSSharedFunctions.CreatePartGeoBOM_GetCompSettings(dOffsetTop, dOffsetLeft, dOffsetBottom, dOffsetRight, _
                                                                     dOffsetExtTop + dOffsetAtSill, dOffsetExtLeft, _
                                                                     dOffsetExtBottom, dOffsetExtRight, _
                                                                     "", "", "", "", "", "", "", "", "", "", "", "", "", "", oCompSettings)

                        If CSSharedFunctions.CreatePartGeoBOM_CreatePart(strPartDescription, strPartNumber, "Vinyl Component", _
                            strPartID, dOffsetToCenter, oCompSettings, oCommon.Windows(0), oAssembly, oSegs, oSeg, _
                            oInstrList) Then

                            Dim strBevelValue As String = ""
                            If bCutAngle1 Then
                                strBevelValue = "Cut Angle 1"
                            ElseIf bCutAngle2 Then
                                strBevelValue = "Cut Angle 2"
                            End If

                            If strBevelValue <> "" Then
                                Dim oMLB_TempAssembly As CommonLibrary.MultilevelBom

                                oMLB_TempAssembly = New CommonLibrary.MultilevelBom("Temp Asssembly", 1)
                                ' The filler's temp copy uses HD in the first three end code slots
                                ' and SD in the rest. This pattern differs from the HD/SL pattern
                                ' used for the jamb and nosing.
                                CSSharedFunctions.CreatePartGeoBOM_GetCompSettings(dOffsetTop, dOffsetLeft, dOffsetBottom, dOffsetRight, _
                                                                             dOffsetExtTop + dOffsetAtSill, dOffsetExtLeft, _
                                                                             dOffsetExtBottom, dOffsetExtRight, "HD", "HD", "HD", "SD", "SD", "SD", "SD", "SD", _
                                                                             "SD", "SD", "SD", "SD", "SD", "SD", oCompSettings)

                                If CSSharedFunctions.CreatePartGeoBOM_CreatePart("Temp", "Temp", "Temp", "Temp", 0, oCompSettings, _
                                    oCommon.Windows(0), oMLB_TempAssembly, oSegs, oSeg, _
                                        oInstrList) Then

                                    If Not oAssembly.Parts(oAssembly.Parts.Count - 1). _
                                        Instructions(strBevelValue) Is Nothing AndAlso _
                                            Not oMLB_TempAssembly.Parts(oMLB_TempAssembly.Parts.Count - 1). _
                                                Instructions(strBevelValue) Is Nothing Then
                                        oAssembly.Parts(oAssembly.Parts.Count - 1) _
                                            .Instructions(strBevelValue).Value = _
                                            oMLB_TempAssembly.Parts(oMLB_TempAssembly.Parts.Count - 1) _
                                                .Instructions(strBevelValue).Value
                                    End If
                                End If
                            End If
                        End If
                    End If

                End If

                ' The interior stop has two main paths. Vinyl core or new-style extrusion frames
                ' use fixed extrusion numbers from the super saw set, the two-piece square set or
                ' the standard set. Old-style wood core frames use 4689 or 4712 with a width
                ' computed from the glass. Each number sets a thickness for the miter offset, and
                ' the barb kit flags pick the stop holder clip counted later.
                strPartID = "Interior Stop"
                strPartDescription = CSSharedFunctions.BOM_CreatePartDescription(strPartID, strValueInteriorSpecies, _
                    String.Empty, strJoinType, False)
                strPartNumber = "9999"

                dPartMaterialThickness = 0
                dAtPartWidth = 0
                Dim dBarbKitAtPartWidth As Single = 0
                Dim dSquareStopAtPartWidth As Single = 0

                Dim bBarbKitLargeGlazeSelect As Boolean = False
                Dim bBarbKit118Select As Boolean = False

                If Not bVistaLuxeWoodCore Or bNewStyleExtrusion Then
                    ' This path runs only for a non wood core frame with the super saw flag set.
                    ' It chooses by glass class alone and sets no thickness, so miter offsets
                    ' there use zero thickness.
                    If bVistaLuxeSuperSaw And Not bVistaLuxeWoodCore Then
                        Select Case strValueJambType
                            Case "Accent Match Casement/Awning", "Accent Match Door"
                                If bGlass3Lite Then ''IG (any glass over 1"), 3/4" Interior stop NO Glid. Trap Kit
                                    strPartNumber = "4690"
                                ElseIf bLamGlass Then '' LAMINATED (any laminated glass), 3/4" Interior stop NO Glid. Trap Kit
                                    strPartNumber = "4625"
                                Else '' Sgl. Pane, Thin IG, 3/4" Interior stop NO Glid. Trap Kit
                                    strPartNumber = "4625"
                                End If
                            Case "Accent Plus", "Accent 2.0", "Flush"
                                If bGlass3Lite Then ''IG (any glass over 1"), 3/4" Interior stop NO Glid. Trap Kit
                                    strPartNumber = "4690"
                                ElseIf bLamGlass Then '' LAMINATED (any laminated glass), 3/4" Interior stop NO Glid. Trap Kit
                                    strPartNumber = "4625"
                                Else '' Sgl. Pane, Thin IG, 3/4" Interior stop NO Glid. Trap Kit
                                    strPartNumber = "4627"
                                End If
                        End Select
                    ElseIf strValueStopProfile = "Square (2 Piece)" Then
                        ' Replace inserts " (Part B)" after the part ID in the description. A
                        ' second piece labelled Part A is created after this stop.
                        strPartDescription = Replace(strPartDescription, strPartID, strPartID & " (Part B)")

                        Select Case strValueJambType
                            Case "Accent Match Casement/Awning", "Accent Match Door"
                                ' For the square profile, wood core new-style frames and vinyl
                                ' core frames choose from the same glass classes. Only vinyl core
                                ' sets a barb kit flag, which picks the stop holder clip type.
                                If bVistaLuxeWoodCore Then
                                    If bGlass3Lite Then '4701, 1.806 Int. Stop D Height
                                        strPartNumber = "4701"
                                        dPartMaterialThickness = 1.806
                                    ElseIf bLamGlass Then '4699, 1.93 Int. Stop D Height
                                        strPartNumber = "4699"
                                        dPartMaterialThickness = 1.93
                                    Else ' 4699, 1.93 Int. Stop D Height
                                        strPartNumber = "4699"
                                        dPartMaterialThickness = 1.93
                                    End If
                                Else
                                    If bGlass3Lite Then ''IG (any glass over 1"), Straight Stop Part A (D-Height), 4717, Small Part A Stop
                                        strPartNumber = "4717"
                                        dPartMaterialThickness = 1.806
                                        bBarbKit118Select = True
                                    ElseIf bLamGlass Then '' LAMINATED (any laminated glass),Straight Stop Part A for Square Profile 4699
                                        strPartNumber = "4699"
                                        dPartMaterialThickness = 1.93
                                    Else
                                        strPartNumber = "4699"
                                        dPartMaterialThickness = 1.93
                                    End If
                                End If

                            Case "Accent Plus", "Accent 2.0", "Flush"
                                If bVistaLuxeWoodCore Then
                                    If bGlass3Lite Then ''IG (any glass over 1"), 4701, 1.806 Int. Stop D Height
                                        strPartNumber = "4701"
                                        dPartMaterialThickness = 1.806
                                    ElseIf bLamGlass Then '' LAMINATED (any laminated glass),4699, 1.93 Int. Stop D Height
                                        strPartNumber = "4699"
                                        dPartMaterialThickness = 1.93
                                    Else '' Sgl. Pane, Thin IG, 4700, 2.305 Int. Stop D Height
                                        strPartNumber = "4700"
                                        dPartMaterialThickness = 2.305
                                        ' A triangular interior bar profile swaps in a thinner
                                        ' stop with thickness 1.96875, only in the fallback glass
                                        ' case of the Accent Plus, Accent 2.0 and Flush group.
                                        If strInteriorBarProfile = "Triangular" Then
                                            strPartNumber = "4721"   ' Interior Stop, 7/8, triangular profile glz pkt., 5/16 hook for .125 glass. Part A, 7/8
                                            dPartMaterialThickness = 1.96875
                                        End If
                                    End If
                                Else
                                    If bGlass3Lite Then '' IG (any glass over 1"), Straight Stop Part A (D-Height), 4717, Small Part A Stop
                                        strPartNumber = "4717"
                                        dPartMaterialThickness = 1.806
                                        bBarbKit118Select = True
                                    ElseIf bLamGlass Then '' LAMINATED (any laminated glass),Straight Stop Part A for Square Profile 4699
                                        strPartNumber = "4699"
                                        dPartMaterialThickness = 1.93
                                    ElseIf b118ThickDBL Then '' Sgl. Pane, Thin IG, Standard Entry, Straight Part A for Square Profile 30294
                                        strPartNumber = "4726"
                                        dPartMaterialThickness = 2.056
                                        bBarbKit118Select = True
                                    Else ' Sgl. Pane, Thin IG, Standard Entry, Straight Part A for Square Profile 30294
                                        strPartNumber = "4716"
                                        dPartMaterialThickness = 2.305
                                        bBarbKitLargeGlazeSelect = True
                                        If strInteriorBarProfile = "Triangular" Then
                                            strPartNumber = "4722"   ' Interior Stop, 7/8, triangular profile glz pkt., 5/16 hook for .125 glass. Part A, 7/8
                                            dPartMaterialThickness = 1.96875
                                            bBarbKitLargeGlazeSelect = True
                                        End If
                                    End If
                                End If

                        End Select
                    Else
                        ' This standard set covers a stop profile that is not "Square (2 Piece)".
                        ' The vinyl core three-lite and b118ThickDBL cases select the triple clip,
                        ' and its final fallback selects the large glaze clip.
                        Select Case strValueJambType
                            Case "Accent Match Casement/Awning", "Accent Match Door"
                                ''Part B, Connects to Part A (2 Piece Installed Stops), D Height
                                If bVistaLuxeWoodCore Then
                                    If bGlass3Lite Then '4694, 2.21875 Int. Stop Part B D Height
                                        strPartNumber = "4694"
                                        dPartMaterialThickness = 2.21875
                                    ElseIf bLamGlass Then '4691, 2.34375 Int. Stop Part B D Height
                                        strPartNumber = "4691"
                                        dPartMaterialThickness = 2.34375
                                    Else ' 4691, 2.34375 Int. Stop Part B D Height
                                        strPartNumber = "4691"
                                        dPartMaterialThickness = 2.34375
                                    End If
                                Else
                                    If bGlass3Lite Then ' Interior Stop Long Arms 4720
                                        strPartNumber = "4720"
                                        dPartMaterialThickness = 2.21875
                                        bBarbKit118Select = True
                                    ElseIf bLamGlass Then '' LAMINATED (any laminated glass)
                                        strPartNumber = "4691"
                                        dPartMaterialThickness = 2.34375
                                    Else '' Sgl. Pane, Thin IG, Standard Entry 4691
                                        strPartNumber = "4691"
                                        dPartMaterialThickness = 2.34375
                                    End If
                                End If

                            Case "Accent Plus", "Accent 2.0", "Flush"
                                If bVistaLuxeWoodCore Then
                                    If bGlass3Lite Then '4694, 2.21875 Int. Stop Part B D Height
                                        strPartNumber = "4694"
                                        dPartMaterialThickness = 2.21875
                                    ElseIf bLamGlass Then '' LAMINATED (any laminated glass),4691, 2.34375 Int. Stop Part B D Height
                                        strPartNumber = "4691"
                                        dPartMaterialThickness = 2.34375
                                    ElseIf b118ThickDBL Then '' Sgl. Pane, Thin IG, & Std. Entry for Square Profile 4725
                                        strPartNumber = "4725"
                                        dPartMaterialThickness = 2.471
                                    Else ' Sgl. Pane, Thin IG, 7/8 hook, 5/16 glz. pkt for Square Profile
                                        strPartNumber = "4692"
                                        dPartMaterialThickness = 2.71875
                                    End If
                                Else
                                    If bGlass3Lite Then ' Interior Stop Long Arms 4720
                                        strPartNumber = "4720"
                                        dPartMaterialThickness = 2.21875
                                        bBarbKit118Select = True
                                    ElseIf bLamGlass Then '' LAMINATED (any laminated glass)
                                        strPartNumber = "4691"
                                        dPartMaterialThickness = 2.34375
                                    ElseIf b118ThickDBL Then '' Sgl. Pane, Thin IG, Standard Entry
                                        strPartNumber = "4725"
                                        dPartMaterialThickness = 2.471
                                        bBarbKit118Select = True
                                    Else ' Sgl. Pane, Thin IG, Standard Entry
                                        strPartNumber = "4719"
                                        dPartMaterialThickness = 2.71875
                                        bBarbKitLargeGlazeSelect = True
                                    End If
                                End If

                        End Select
                    End If
                Else
                    ' Old-style wood core stops use a single number, 4689, or 4712 for the square
                    ' two-piece profile. Their width is computed below rather than taken from a
                    ' fixed thickness.
                    strPartNumber = "4689"
                    If strValueStopProfile = "Square (2 Piece)" Then
                        strPartNumber = "4712" 'Interior Stop Part B 2 Piece Square Profile, .984 thick 2.344 D-Dimension.
                    End If

                    Dim dPartDWidth As Single = 0
                    Select Case strValueJambType
                        Case "Accent Match Casement/Awning", "Accent Match Door"
                            ' With a fractional glass thickness, the width is a base minus that
                            ' thickness. On Accent Match, 7/8 glass gives 3.21875 - 0.875 =
                            ' 2.34375, the same as the fallback. On Accent Plus, Accent 2.0 or
                            ' Flush the base is 3.59375. Otherwise a fixed width follows the glass
                            ' class, and an unlisted frame style leaves 0.
                            If dNumberGlassThick > 0 Then
                                dPartDWidth = (3.21875 - dNumberGlassThick)
                            ElseIf bGlass1Lite Then
                                dPartDWidth = 3.09375
                            ElseIf bGlass3Lite Then
                                dPartDWidth = 1.84375
                            ElseIf bLamGlass Then
                                dPartDWidth = 1.96875
                            Else
                                dPartDWidth = 2.34375
                            End If
                        Case "Accent Plus", "Accent 2.0", "Flush"
                            If dNumberGlassThick > 0 Then
                                dPartDWidth = (3.59375 - dNumberGlassThick)
                            ElseIf bGlass1Lite Then
                                dPartDWidth = 3.46875
                            ElseIf bGlass3Lite Then
                                dPartDWidth = 2.21875
                            ElseIf bLamGlass Then
                                dPartDWidth = 2.34375
                            Else
                                dPartDWidth = 2.71875
                            End If
                    End Select
                    ' The width is sent as a Part Width instruction and also used as the material
                    ' thickness for the miter offset helper.
                    oInstrList.Add(New CommonLibrary.MultilevelBomInstruction("Part Width", dPartDWidth))
                    dPartMaterialThickness = dPartDWidth
                End If


                ' The stop is flagged for a field mull in preference to a factory mull. It gets no
                ' flag when neither WOD type is present.
                If bHorizontalFieldMullWOD Then
                    oInstrList.Add(New CommonLibrary.MultilevelBomInstruction("Flag for Mull", "Field"))
                ElseIf bHorizontalFactoryMullWOD Then
                    oInstrList.Add(New CommonLibrary.MultilevelBomInstruction("Flag for Mull", "Factory"))
                End If
                ' The stop takes the frame and interior species, a dash as exterior species, the
                ' interior color and the Stops component name.
                oInstrList.Add(New CommonLibrary.MultilevelBomInstruction("Frame Species", strValueFrameSpecies))
                oInstrList.Add(New CommonLibrary.MultilevelBomInstruction("Interior Species", strValueInteriorSpecies))
                oInstrList.Add(New CommonLibrary.MultilevelBomInstruction("Exterior Species", "-"))
                oInstrList.Add(New CommonLibrary.MultilevelBomInstruction("Color", strColorInt))
                oInstrList.Add(New CommonLibrary.MultilevelBomInstruction("Component Part Name", "Stops"))
                If bLoosePostKit Then
                    oInstrList.Add(New CommonLibrary.MultilevelBomInstruction("Loose Corner Glazing Kit", "Yes"))
                End If


                ' Stop miter ends get bevel instructions and the Bevels As Angles rounding group,
                ' not the CNC corner group used on the jamb.
                If bCutAngle1 Then
                    oInstrList.AddRange( _
                    AddBevelAndEdgeAngleInstructions(dMiteredCornerBevel, 0))

                    oInstrList.Add(New CommonLibrary.MultilevelBomInstruction("Wood/Extrusion Length Rounding Group", _
                                                                              "Bevels As Angles"))
                ElseIf bCutAngle2 Then
                    oInstrList.AddRange( _
                    AddBevelAndEdgeAngleInstructions(0, dMiteredCornerBevel))

                    oInstrList.Add(New CommonLibrary.MultilevelBomInstruction("Wood/Extrusion Length Rounding Group", _
                                                                              "Bevels As Angles"))
                End If

                ' The default stop offsets are 0.6875 and -0.875, with no side oversize. Old-style
                ' wood core uses 0.734375 and -0.828125 with -0.046875 side oversize, and super
                ' saw uses 0.765625 and -0.796875 with -0.078125. In each set the edge offset
                ' minus the exterior offset is 1.5625.
                dOffset = 0.6875
                dOffsetExt = -0.875
                dSideOffset = 0

                If bVistaLuxeWoodCore And Not bNewStyleExtrusion Then
                    dOffset = 0.734375
                    dOffsetExt = -0.828125
                    dSideOffset = -0.046875
                ElseIf bVistaLuxeSuperSaw And Not bVistaLuxeWoodCore Then
                    dOffset = 0.765625
                    dOffsetExt = -0.796875
                    dSideOffset = -0.078125
                End If

                dOffsetToCenter = 0
                dOffsetTop = dOffset
                dOffsetLeft = dOffset
                dOffsetBottom = dOffset
                dOffsetRight = dOffset
                dOffsetExtTop = dOffsetExt
                dOffsetExtLeft = dOffsetExt
                dOffsetExtBottom = dOffsetExt
                dOffsetExtRight = dOffsetExt
                ' Top oversize takes the side offset, while left, bottom and right take the
                ' negative edge offset. A head segment uses the side offset on left and right as
                ' well. With the defaults, top is 0 and the other three are -0.6875, or 0 on the
                ' sides of a head.
                dOversizeTop = dSideOffset
                dOversizeLeft = -dOffset
                dOversizeBottom = -dOffset
                dOversizeRight = -dOffset

                If strJoinType = "Head" Then
                    dOversizeLeft = dSideOffset
                    dOversizeRight = dSideOffset
                End If

                ' At a miter end, the at-part width starts at -0.71875 for Accent styles or -11/32
                ' for Flush. It then subtracts the glass thickness, or a fixed amount by glass
                ' class, and a 0.03125 kerf. For example, Accent Plus with 7/8 glass gives
                ' -1.59375, saved as the barb kit width on new-style extrusion, then -1.625 after
                ' the kerf.
                If bCutAngle1 Or bCutAngle2 Then

                    Select Case strValueJambType
                        Case "Accent Match Casement/Awning", "Accent Match Door", "Accent Plus", "Accent 2.0"
                            dAtPartWidth = -0.71875
                        Case "Flush"
                            dAtPartWidth = -11 / 32
                    End Select

                    If dNumberGlassThick > 0 Then
                        dAtPartWidth -= dNumberGlassThick
                    ElseIf bGlass1Lite Then
                        dAtPartWidth = dAtPartWidth - 0.125
                    ElseIf bGlass3Lite Then
                        dAtPartWidth = dAtPartWidth - 1.3984375
                    ElseIf bLamGlass Then
                        dAtPartWidth = dAtPartWidth - 1.2734375
                    ElseIf b118ThickDBL Then
                        dAtPartWidth = dAtPartWidth - 1.125
                    Else
                        dAtPartWidth = dAtPartWidth - 7 / 8
                    End If

                    If bNewStyleExtrusion Then
                        dBarbKitAtPartWidth = dAtPartWidth    ''BarbKit
                        dAtPartWidth = dAtPartWidth - 0.03125  'kerf at angle cut
                    Else
                        dAtPartWidth = dAtPartWidth - 0.03125  'kerf at angle cut
                    End If

                    ' For the square two-piece stop, the width before this deduction is saved for
                    ' Part A. This piece then subtracts 0.414, or 0.757 with a triangular bar
                    ' profile. Continuing the example, -1.625 becomes -2.039 here and stays -1.625
                    ' for Part A.
                    If strValueStopProfile = "Square (2 Piece)" Then
                        dSquareStopAtPartWidth = dAtPartWidth
                        If strInteriorBarProfile = "Triangular" Then
                            dAtPartWidth = dAtPartWidth - 0.757
                        Else
                            dAtPartWidth = dAtPartWidth - 0.414
                        End If
                    End If

                    ' A mitered side zeroes its edge offset and oversize and takes the helper's
                    ' exterior offset from the thickness and width above.
                    If bMiteredCornerOnLeftSide Then
                        dOffsetLeft = 0
                        dOversizeLeft = 0
                        dOffsetExtLeft = CSSharedFunctions.GetMiteredCornerInfo_SideOffset(oWindow, dPartMaterialThickness, _
                            dAtPartWidth)
                    End If
                    If bMiteredCornerOnRightSide Then
                        dOffsetRight = 0
                        dOversizeRight = 0
                        dOffsetExtRight = CSSharedFunctions.GetMiteredCornerInfo_SideOffset(oWindow, dPartMaterialThickness, _
                            dAtPartWidth)
                    End If
                    If bCutAngle1 Or bCutAngle2 Then
                        ' Angled stop ends are created with an offset to center of 0.5 instead of
                        ' 0.
                        dOffsetToCenter = 0.5
                    End If
                End If


                ' Several end code slots take "T", and the four oversizes are passed as trailing
                ' arguments. The circle call below leaves them out.
                CSSharedFunctions.CreatePartGeoBOM_GetCompSettings(dOffsetTop, dOffsetLeft, dOffsetBottom, dOffsetRight, _
                    dOffsetExtTop + dOffsetAtSill, dOffsetExtLeft, dOffsetExtBottom, dOffsetExtRight, _
                    "", "", "", "T", "", "", "T", "T", "", "T", "T", "", "", "", oCompSettings, _
                    dOversizeTop, dOversizeLeft, dOversizeBottom, dOversizeRight)

                ' For a circular window, the settings are rebuilt with empty end codes and no
                ' oversizes, replacing the values built just above.
                If oWindow.Shape = WindowTypes.Circle Then
                    'circle
                    CSSharedFunctions.CreatePartGeoBOM_GetCompSettings(dOffsetTop, dOffsetLeft, dOffsetBottom, dOffsetRight, _
                        dOffsetExtTop + dOffsetAtSill, dOffsetExtLeft, dOffsetExtBottom, dOffsetExtRight, _
                        "", "", "", "", "", "", "", "", "", "", "", "", "", "", oCompSettings)
                End If


                If strGeoBomSegJoinCCW <> "" Then
                    oInstrList.Add(New CommonLibrary.MultilevelBomInstruction("GeoBomSegJoinCWIndex", strGeoBomSegJoinCCW))
                End If


                ' As with the jamb, a successful stop creation on a miter end triggers a temp
                ' rebuild. The temp part's cut angle value then overwrites the real stop's value.
                If CSSharedFunctions.CreatePartGeoBOM_CreatePart(strPartDescription, strPartNumber, "Wood Part", _
                    strPartID, dOffsetToCenter, oCompSettings, oCommon.Windows(0), oAssembly, oSegs, oSeg, _
                    oInstrList) Then

                    Dim strBevelValue As String = ""
                    If bCutAngle1 Then
                        strBevelValue = "Cut Angle 1"
                    ElseIf bCutAngle2 Then
                        strBevelValue = "Cut Angle 2"
                    End If

                    If strBevelValue <> "" Then
                        Dim oMLB_TempAssembly As CommonLibrary.MultilevelBom

                        oMLB_TempAssembly = New CommonLibrary.MultilevelBom("Temp Asssembly", 1)
                        CSSharedFunctions.CreatePartGeoBOM_GetCompSettings(dOffsetTop, dOffsetLeft, dOffsetBottom, dOffsetRight, _
                            dOffsetExtTop + dOffsetAtSill, dOffsetExtLeft, dOffsetExtBottom, dOffsetExtRight, _
                            "", "", "", "SD", "SD", "SD", "SD", "SD", "", "", "SD", "", "", "", oCompSettings)

                        If CSSharedFunctions.CreatePartGeoBOM_CreatePart("Temp", "Temp", "Temp", "Temp", 0, oCompSettings, oCommon.Windows(0), _
                                oMLB_TempAssembly, oSegs, oSeg, oInstrList) Then

                            If Not oAssembly.Parts(oAssembly.Parts.Count - 1).Instructions(strBevelValue) Is Nothing AndAlso _
                                Not oMLB_TempAssembly.Parts(oMLB_TempAssembly.Parts.Count - 1). _
                                Instructions(strBevelValue) Is Nothing Then
                                oAssembly.Parts(oAssembly.Parts.Count - 1).Instructions(strBevelValue).Value = _
                                    oMLB_TempAssembly.Parts(oMLB_TempAssembly.Parts.Count - 1).Instructions( _
                                    strBevelValue).Value
                            End If
                        End If
                    End If
                End If

                ' The Part A piece is added when the square profile is chosen, the super saw flag
                ' is off, and the frame is not an old-style wood core.
                If strValueStopProfile = "Square (2 Piece)" And Not bVistaLuxeSuperSaw And Not (bVistaLuxeWoodCore And Not bNewStyleExtrusion) Then

                    'Create 2nd part of 2 piece square stop.
                    strPartID = "Interior Stop"
                    strPartDescription = CSSharedFunctions.BOM_CreatePartDescription(strPartID & " (Part A)", _
                        strValueInteriorSpecies, String.Empty, strJoinType, False)
                    ' Part A uses 4711, or 4724 with a triangular interior bar profile. It repeats
                    ' the species, color and loose glazing kit instructions for itself.
                    strPartNumber = "4711"
                    If strInteriorBarProfile = "Triangular" Then
                        strPartNumber = "4724"
                    End If

                    oInstrList.Add(New CommonLibrary.MultilevelBomInstruction("Frame Species", strValueFrameSpecies))
                    oInstrList.Add(New CommonLibrary.MultilevelBomInstruction("Interior Species", _
                        strValueInteriorSpecies))
                    oInstrList.Add(New CommonLibrary.MultilevelBomInstruction("Exterior Species", "-"))
                    oInstrList.Add(New CommonLibrary.MultilevelBomInstruction("Color", strColorInt))

                    If bLoosePostKit Then
                        oInstrList.Add(New CommonLibrary.MultilevelBomInstruction("Loose Corner Glazing Kit", "Yes"))
                    End If

                    If bCutAngle1 Then

                        oInstrList.AddRange( _
                        AddBevelAndEdgeAngleInstructions(dMiteredCornerBevel, 0))

                    ElseIf bCutAngle2 Then

                        oInstrList.AddRange( _
                        AddBevelAndEdgeAngleInstructions(0, dMiteredCornerBevel))

                    End If

                    ' Part A uses 0.661 and -0.9015, whose difference is again 1.5625. Thickness
                    ' is 0.609, or 0.794 when triangular. The top oversize, and the sides of a
                    ' head, take 0.0265.
                    dOffset = 0.661
                    dOffsetExt = -0.9015
                    dPartMaterialThickness = 0.609
                    If strInteriorBarProfile = "Triangular" Then
                        dPartMaterialThickness = 0.794
                    End If
                    dOffsetToCenter = 0
                    dOffsetTop = dOffset
                    dOffsetLeft = dOffset
                    dOffsetBottom = dOffset
                    dOffsetRight = dOffset
                    dOffsetExtTop = dOffsetExt
                    dOffsetExtLeft = dOffsetExt
                    dOffsetExtBottom = dOffsetExt
                    dOffsetExtRight = dOffsetExt
                    dOversizeTop = 0.0265
                    dOversizeLeft = -dOffset
                    dOversizeBottom = -dOffset
                    dOversizeRight = -dOffset

                    If strJoinType = "Head" Then
                        dOversizeLeft = 0.0265
                        dOversizeRight = 0.0265
                    End If

                    ' Part A's miter offset uses the width saved before the square-stop deduction.
                    ' That width is set only on a cut-angle segment and is zero elsewhere.
                    If bMiteredCornerOnLeftSide Then
                        dOffsetLeft = 0
                        dOversizeLeft = 0
                        dOffsetExtLeft = CSSharedFunctions.GetMiteredCornerInfo_SideOffset(oWindow, dPartMaterialThickness, dSquareStopAtPartWidth)
                    End If

                    If bMiteredCornerOnRightSide Then
                        dOffsetRight = 0
                        dOversizeRight = 0
                        dOffsetExtRight = CSSharedFunctions.GetMiteredCornerInfo_SideOffset(oWindow, dPartMaterialThickness, dSquareStopAtPartWidth)
                    End If

                    If bCutAngle1 Or bCutAngle2 Then
                        dOffsetToCenter = 0.5
                    End If


                    CSSharedFunctions.CreatePartGeoBOM_GetCompSettings(dOffsetTop, dOffsetLeft, dOffsetBottom, dOffsetRight, _
                        dOffsetExtTop + dOffsetAtSill, dOffsetExtLeft, dOffsetExtBottom, dOffsetExtRight, _
                        "", "", "", "T", "", "", "T", "T", "", "T", "T", "", "", "", oCompSettings, _
                        dOversizeTop, dOversizeLeft, dOversizeBottom, dOversizeRight)

                    If oWindow.Shape = WindowTypes.Circle Then
                        'circle
                        CSSharedFunctions.CreatePartGeoBOM_GetCompSettings(dOffsetTop, dOffsetLeft, dOffsetBottom, dOffsetRight, _
                            dOffsetExtTop + dOffsetAtSill, dOffsetExtLeft, dOffsetExtBottom, dOffsetExtRight, _
                            "", "", "", "", "", "", "", "", "", "", "", "", "", "", oCompSettings)
                    End If

                    If strGeoBomSegJoinCCW <> "" Then
                        oInstrList.Add(New CommonLibrary.MultilevelBomInstruction("GeoBomSegJoinCWIndex", strGeoBomSegJoinCCW))
                    End If

                    If CSSharedFunctions.CreatePartGeoBOM_CreatePart(strPartDescription, strPartNumber, "Wood Part", _
                    strPartID, dOffsetToCenter, oCompSettings, oCommon.Windows(0), oAssembly, oSegs, oSeg, _
                    oInstrList) Then

                        Dim strBevelValue As String = ""
                        If bCutAngle1 Then
                            strBevelValue = "Cut Angle 1"
                        ElseIf bCutAngle2 Then
                            strBevelValue = "Cut Angle 2"
                        End If

                        If strBevelValue <> "" Then
                            Dim oMLB_TempAssembly As CommonLibrary.MultilevelBom

                            oMLB_TempAssembly = New CommonLibrary.MultilevelBom("Temp Asssembly", 1)
                            CSSharedFunctions.CreatePartGeoBOM_GetCompSettings(dOffsetTop, dOffsetLeft, dOffsetBottom, dOffsetRight, _
                                dOffsetExtTop + dOffsetAtSill, dOffsetExtLeft, dOffsetExtBottom, dOffsetExtRight, _
                                "", "", "", "SD", "SD", "SD", "SD", "SD", "", "", "SD", "", "", "", oCompSettings)

                            If CSSharedFunctions.CreatePartGeoBOM_CreatePart("Temp", "Temp", "Temp", "Temp", 0, oCompSettings, oCommon.Windows(0), oMLB_TempAssembly, oSegs, oSeg, oInstrList) Then

                                If Not oAssembly.Parts(oAssembly.Parts.Count - 1).Instructions(strBevelValue) Is Nothing AndAlso Not oMLB_TempAssembly.Parts(oMLB_TempAssembly.Parts.Count - 1).Instructions(strBevelValue) Is Nothing Then
                                    oAssembly.Parts(oAssembly.Parts.Count - 1).Instructions(strBevelValue).Value = oMLB_TempAssembly.Parts(oMLB_TempAssembly.Parts.Count - 1).Instructions(strBevelValue).Value
                                End If
                            End If
                        End If
                    End If
                End If

                ' The stop holder follows the same core condition as the extrusion stop choice.
                ' Old-style wood core frames get none.
                If Not bVistaLuxeWoodCore Or bNewStyleExtrusion Then
                    'Interior Stop Holder
                    strPartID = "Interior Stop Holder"
                    strPartDescription = CSSharedFunctions.BOM_CreatePartDescription(strPartID, String.Empty, String.Empty, strJoinType, False)

                    If bVistaLuxeSuperSaw And Not bVistaLuxeWoodCore Then

                        strPartNumber = "B5713"
                        ' For super saw, the holder is first laid out in a throwaway assembly with
                        ' offsets that depend on whether the segment is a head, sill or side. Its
                        ' cut length and cut angles are then read back, and a missing or
                        ' non-numeric value counts as 0.
                        Dim oMLB_TempAssembly As New CommonLibrary.MultilevelBom("Temp Asssembly", 1)
                        If oWindow.Shape = WindowTypes.Circle Then
                            'circle
                            CSSharedFunctions.CreatePartGeoBOM_GetCompSettings(0, 0, 0, 0, _
                                -0.640625 + dOffsetAtSill, -0.640625, -0.640625, -0.640625, _
                                "", "", "", "", "", "", "", "", "", "", "", "", "", "", oCompSettings)
                        Else

                            Select Case strJoinType
                                Case "Head"
                                    CSSharedFunctions.CreatePartGeoBOM_GetCompSettings(1, 1, 0, 1, _
                                        -1 + dOffsetAtSill, -1, -0.640625, -1, _
                                        "", "", "", "SD", "", "", "SD", "SD", "", "HD", "SD", "", "", "", oCompSettings)
                                Case "Sill"
                                    CSSharedFunctions.CreatePartGeoBOM_GetCompSettings(0, 1, 1, 1, _
                                        -0.640625 + dOffsetAtSill, -1, -1, -1, _
                                        "", "", "", "SD", "", "", "SD", "SD", "", "HD", "SD", "", "", "", oCompSettings)
                                Case "LeftSide", "RightSide"
                                    CSSharedFunctions.CreatePartGeoBOM_GetCompSettings(1, 0, 1, 0, _
                                        -1 + dOffsetAtSill, -0.640625, -1, -0.640625, _
                                        "", "", "", "SD", "", "", "SD", "SD", "", "HD", "SD", "", "", "", oCompSettings)
                            End Select

                        End If


                        If CSSharedFunctions.CreatePartGeoBOM_CreatePart("Temp", "Temp", "Temp", "Temp", 0, oCompSettings, oCommon.Windows(0), _
                            oMLB_TempAssembly, oSegs, oSeg, oInstrList) Then

                            Dim oTempPart As CommonLibrary.MultilevelBomPart = oMLB_TempAssembly.Parts(oMLB_TempAssembly.Parts.Count - 1)
                            Dim dVSACutLength As Single = 0
                            If Not oTempPart.Instructions("Cut Length") Is Nothing AndAlso IsNumeric(oTempPart.Instructions("Cut Length").Value) Then
                                dVSACutLength = oTempPart.Instructions("Cut Length").Value
                            End If
                            Dim dVSACutAngle1 As Single = 0
                            If Not oTempPart.Instructions("Cut Angle 1") Is Nothing AndAlso IsNumeric(oTempPart.Instructions("Cut Angle 1").Value) Then
                                dVSACutAngle1 = oTempPart.Instructions("Cut Angle 1").Value
                            End If
                            Dim dVSACutAngle2 As Single = 0
                            If Not oTempPart.Instructions("Cut Angle 2") Is Nothing AndAlso IsNumeric(oTempPart.Instructions("Cut Angle 2").Value) Then
                                dVSACutAngle2 = oTempPart.Instructions("Cut Angle 2").Value
                            End If
                            ' The length is trimmed only when the length and both angles are
                            ' positive, and only on a circle or at a head end next to another
                            ' head. The arm depth is d = 23/64. The outer trim is d·cos a/sin a.
                            ' Above 45 degrees, d·sin(2a-90)/sin(2a) is also subtracted; below 45,
                            ' d·cos 2a/sin 2a is added.
                            If dVSACutLength > 0 And dVSACutAngle1 > 0 And dVSACutAngle2 > 0 Then
                                Dim dArmDepth As Single = 23 / 64
                                If oWindow.Shape = WindowTypes.Circle Or (strJoinType = "Head" AndAlso strJoinTypeCW = "Head") Then
                                    Dim dComplementAngle1 As Single = 90 - dVSACutAngle1
                                    ' At a = 60 the outer trim is 0.359375 × 0.5 / 0.866 ≈ 0.2075
                                    ' and the inner trim is the same, so about 0.415 is removed.
                                    ' At 45 only the outer 0.359375 applies. At 30, 0.6225 is
                                    ' removed and 0.2075 added back.
                                    Dim dSideOffsetOUT As Single = Math.Sin(SharedLibrary.MathHelpers.ConvertDegreesToRadians(dComplementAngle1)) * dArmDepth / Math.Sin(SharedLibrary.MathHelpers.ConvertDegreesToRadians(dVSACutAngle1))
                                    dVSACutLength -= dSideOffsetOUT
                                    If dVSACutAngle1 > 45 Then
                                        Dim dSideOffsetIN As Single = Math.Sin(SharedLibrary.MathHelpers.ConvertDegreesToRadians(dVSACutAngle1 - dComplementAngle1)) * dArmDepth / Math.Sin(SharedLibrary.MathHelpers.ConvertDegreesToRadians(90 - (dVSACutAngle1 - dComplementAngle1)))
                                        dVSACutLength -= dSideOffsetIN
                                    ElseIf dVSACutAngle1 < 45 Then
                                        Dim dSideOffsetIN1 As Single = Math.Sin(SharedLibrary.MathHelpers.ConvertDegreesToRadians(90 - dVSACutAngle1 * 2)) * dArmDepth / Math.Sin(SharedLibrary.MathHelpers.ConvertDegreesToRadians(dVSACutAngle1 * 2))
                                        dVSACutLength += dSideOffsetIN1
                                    End If
                                End If
                                If oWindow.Shape = WindowTypes.Circle Or (strJoinType = "Head" AndAlso strJoinTypeCCW = "Head") Then
                                    Dim dComplementAngle2 As Single = 90 - dVSACutAngle2
                                    Dim dSideOffsetOUT1 As Single = Math.Sin(SharedLibrary.MathHelpers.ConvertDegreesToRadians(dComplementAngle2)) * dArmDepth / Math.Sin(SharedLibrary.MathHelpers.ConvertDegreesToRadians(dVSACutAngle2))
                                    dVSACutLength -= dSideOffsetOUT1
                                    If dVSACutAngle2 > 45 Then
                                        Dim dSideOffsetIN2 As Single = Math.Sin(SharedLibrary.MathHelpers.ConvertDegreesToRadians(dVSACutAngle2 - dComplementAngle2)) * dArmDepth / Math.Sin(SharedLibrary.MathHelpers.ConvertDegreesToRadians(90 - (dVSACutAngle2 - dComplementAngle2)))
                                        dVSACutLength -= dSideOffsetIN2
                                    ElseIf dVSACutAngle2 < 45 Then
                                        Dim dSideOffsetIN3 As Single = Math.Sin(SharedLibrary.MathHelpers.ConvertDegreesToRadians(90 - dVSACutAngle2 * 2)) * dArmDepth / Math.Sin(SharedLibrary.MathHelpers.ConvertDegreesToRadians(dVSACutAngle2 * 2))
                                        dVSACutLength += dSideOffsetIN3
                                    End If
                                End If
                            End If

                            ' The holder is added by lookup with the computed cut length, and only
                            ' when that length is positive.
                            If dVSACutLength > 0 Then

                                oInstrList.Add(New CommonLibrary.MultilevelBomInstruction("Cut Length", dVSACutLength))

                                If bLoosePostKit Then
                                    oInstrList.Add(New CommonLibrary.MultilevelBomInstruction("Loose Corner Glazing Kit", "Yes"))
                                End If

                                CreatePartByLookup(oAssembly, "Vinyl Component", strPartNumber, strPartNumber, strPartDescription, 1, "-", strPartID, _
                                    strSequenceCodeFrame, oInstrList, Nothing)
                            End If
                        End If


                    Else
                        ' The standard holder uses an edge offset of 15/16, an exterior offset of
                        ' -0.622 and thickness 1.234375. Top oversize is -0.1905, as are the sides
                        ' of a head, and -0.9405 elsewhere. Mitered sides use the barb kit width,
                        ' which is set only at a new-style extrusion miter end and is 0 otherwise.
                        strPartNumber = "B5219"

                        If bCutAngle1 Then
                            oInstrList.AddRange(AddBevelAndEdgeAngleInstructions(dMiteredCornerBevel, 0))
                        ElseIf bCutAngle2 Then
                            oInstrList.AddRange(AddBevelAndEdgeAngleInstructions(0, dMiteredCornerBevel))
                        End If

                        If bLoosePostKit Then
                            oInstrList.Add(New CommonLibrary.MultilevelBomInstruction("Loose Corner Glazing Kit", "Yes"))
                        End If

                        dOffset = 15 / 16
                        dOffsetExt = -0.622
                        dPartMaterialThickness = 1.234375
                        dOffsetToCenter = 0
                        dOffsetTop = dOffset
                        dOffsetLeft = dOffset
                        dOffsetBottom = dOffset
                        dOffsetRight = dOffset
                        dOffsetExtTop = dOffsetExt
                        dOffsetExtLeft = dOffsetExt
                        dOffsetExtBottom = dOffsetExt
                        dOffsetExtRight = dOffsetExt
                        dOversizeTop = -0.1905
                        dOversizeLeft = -(dOffset + 0.003)
                        dOversizeBottom = -(dOffset + 0.003)
                        dOversizeRight = -(dOffset + 0.003)

                        If strJoinType = "Head" Then
                            dOversizeLeft = -0.1905
                            dOversizeRight = -0.1905
                        End If

                        If bMiteredCornerOnLeftSide Then
                            dOffsetLeft = 0
                            dOversizeLeft = 0
                            dOffsetExtLeft = CSSharedFunctions.GetMiteredCornerInfo_SideOffset(oWindow, dPartMaterialThickness, dBarbKitAtPartWidth)
                        End If

                        If bMiteredCornerOnRightSide Then
                            dOffsetRight = 0
                            dOversizeRight = 0
                            dOffsetExtRight = CSSharedFunctions.GetMiteredCornerInfo_SideOffset(oWindow, dPartMaterialThickness, dBarbKitAtPartWidth)
                        End If

                        CSSharedFunctions.CreatePartGeoBOM_GetCompSettings(dOffsetTop, dOffsetLeft, dOffsetBottom, dOffsetRight, _
                            dOffsetExtTop + dOffsetAtSill, dOffsetExtLeft, dOffsetExtBottom, dOffsetExtRight, _
                            "", "", "", "T", "", "", "T", "T", "", "T", "T", "", "", "", oCompSettings, _
                            dOversizeTop, dOversizeLeft, dOversizeBottom, dOversizeRight)

                        If oWindow.Shape = WindowTypes.Circle Then
                            'circle
                            CSSharedFunctions.CreatePartGeoBOM_GetCompSettings(dOffsetTop, dOffsetLeft, dOffsetBottom, dOffsetRight, _
                                dOffsetExtTop + dOffsetAtSill, dOffsetExtLeft, dOffsetExtBottom, dOffsetExtRight, _
                                "", "", "", "", "", "", "", "", "", "", "", "", "", "", oCompSettings)
                        End If

                        If CSSharedFunctions.CreatePartGeoBOM_CreatePart(strPartDescription, strPartNumber, "Vinyl Component", strPartID, _
                        dOffsetToCenter, oCompSettings, oCommon.Windows(0), oAssembly, oSegs, oSeg, _
                            oInstrList) Then

                            Dim strBevelValue As String = ""
                            If bCutAngle1 Then
                                strBevelValue = "Cut Angle 1"
                            ElseIf bCutAngle2 Then
                                strBevelValue = "Cut Angle 2"
                            End If

                            If strBevelValue <> "" Then
                                Dim oMLB_TempAssembly As CommonLibrary.MultilevelBom

                                oMLB_TempAssembly = New CommonLibrary.MultilevelBom("Temp Asssembly", 1)
                                CSSharedFunctions.CreatePartGeoBOM_GetCompSettings(dOffsetTop, dOffsetLeft, dOffsetBottom, dOffsetRight, _
                                    dOffsetExtTop + dOffsetAtSill, dOffsetExtLeft, dOffsetExtBottom, dOffsetExtRight, _
                                    "", "", "", "SD", "SD", "SD", "SD", "SD", "", "", "SD", "", "", "", oCompSettings)

                                If CSSharedFunctions.CreatePartGeoBOM_CreatePart("Temp", "Temp", "Temp", "Temp", 0, oCompSettings, _
                                    oCommon.Windows(0), oMLB_TempAssembly, oSegs, oSeg, _
                                    oInstrList) Then

                                    If Not oAssembly.Parts(oAssembly.Parts.Count - 1).Instructions(strBevelValue) Is Nothing AndAlso _
                                        Not oMLB_TempAssembly.Parts(oMLB_TempAssembly.Parts.Count - 1).Instructions(strBevelValue) Is Nothing Then
                                        oAssembly.Parts(oAssembly.Parts.Count - 1).Instructions(strBevelValue).Value = _
                                            oMLB_TempAssembly.Parts(oMLB_TempAssembly.Parts.Count - 1).Instructions(strBevelValue).Value
                                    End If
                                End If
                            End If

                            ' The glazing bracket screw count uses the cut length of the holder
                            ' just created: one per started 12 units plus one. A 30 inch holder
                            ' gives ceiling(2.5) + 1 = 4 screws.
                            dMyAssemblyQty = GetInstructionValues_Numeric(oAssembly.Parts(oAssembly.Parts.Count - 1).Instructions("Cut Length"))
                            nGlazingBracketScrewQty = CInt(nGlazingBracketScrewQty + (Math.Ceiling(dMyAssemblyQty / 12) + 1))
                        End If
                    End If

                End If

                ' Stop holder clips are counted from the segment length, plus the sill offset on
                ' sides, for each segment that got a non super saw holder. The triple clip takes
                ' priority over the large glaze clip, with the plain connection barb holder as
                ' fallback. A loose post kit adds one clip per segment.
                If Not (bVistaLuxeWoodCore And Not bNewStyleExtrusion) And Not bVistaLuxeSuperSaw Then

                    dMyAssemblyQty = oSeg.CompLength

                    If strJoinType.Contains("Side") Then
                        dMyAssemblyQty += dOffsetAtSill
                    End If

                    If bBarbKit118Select Then
                        nStopHolderTripleClipQty += GetVistaLuxeConnectionBarbQuantity_StopHolder(dMyAssemblyQty)
                        If bLoosePostKit Then nStopHolderTripleClipQty += 1
                    ElseIf bBarbKitLargeGlazeSelect Then
                        nStopHolderInteriorClipQty += GetVistaLuxeConnectionBarbQuantity_StopHolder(dMyAssemblyQty)
                        If bLoosePostKit Then nStopHolderInteriorClipQty += 1
                    Else
                        nStopHolderConnectBarbQty += GetVistaLuxeConnectionBarbQuantity_StopHolder(dMyAssemblyQty)
                        If bLoosePostKit Then nStopHolderConnectBarbQty += 1
                    End If
                End If

                ' With "Leave Standard Frame Leg", each non-mitered wood core segment looks for
                ' the first overlapping configuration segment. Only that first overlap is used. A
                ' non-positive length ends the search without adding anything.
                If bVistaLuxeWoodCore And Not (bLeftSideANDMitered Or bRightSideANDMitered) Then
                    Dim strValueInteriorFramePrep As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow.ParentWrapping, _
                        "Casing-Jambs-Trim", "Interior Frame Prep", True)
                    If strValueInteriorFramePrep = "Leave Standard Frame Leg" Then
                        Dim aCompSegs() As CompSegment = CSSharedFunctions.GetConfigurationsCompSegs_ADPTempWorkaround(oSMG.WIDs, False, False, True)
                        Dim aCompSegsRotated() As CompSegment = CSSharedFunctions.RotateCompSegments(aCompSegs)
                        If Not aCompSegsRotated Is Nothing Then
                            For Each oCompSeg As CompSegment In aCompSegsRotated
                                If CSSharedFunctions.DoLineSegmentsOverlap(oCompSeg, oSeg) Then
                                    dMyAssemblyQty = oSeg.CompLength
                                    ' The Eurocore path removes 1.75 from the length and adds a
                                    ' cut, loose connection barb at once. The other path adds a
                                    ' computed count to the total emitted after the loop.
                                    If bVistaLuxeEurocore Then
                                        dMyAssemblyQty = dMyAssemblyQty - 1.75
                                    End If
                                    If strJoinType.Contains("Side") Then
                                        dMyAssemblyQty += dOffsetAtSill
                                    End If
                                    If Not (dMyAssemblyQty > 0) Then Exit For
                                    If bVistaLuxeEurocore Then
                                        strPartID = "Connection Barb"
                                        strPartDescription = CSSharedFunctions.BOM_CreatePartDescription(strPartID, String.Empty, String.Empty, strJoinType, False)
                                        oInstrList.Add(New CommonLibrary.MultilevelBomInstruction("Cut Length", dMyAssemblyQty))
                                        oInstrList.Add(New CommonLibrary.MultilevelBomInstruction("Loose Accessories Hardware", "Yes"))
                                        CreatePartByLookup(oAssembly, "Vinyl Component", "B5203", "5157350", _
                                            strPartDescription, 1, "", strPartID, strSequenceCodeFrame, oInstrList, Nothing)
                                    Else
                                        nConnectionBarbQty += GetVistaLuxeConnectionBarbQuantity(dMyAssemblyQty)
                                    End If
                                    Exit For
                                End If
                            Next oCompSeg
                        End If
                    End If
                End If
            End If

            ' A zero sill offset can place a threshold under aligned windows. Any other sill
            ' offset hands the sill segment to the VistaLuxe sill routine.
            If strJoinType = "Sill" Then

                If dOffsetAtSill = 0 Then

                    Dim oWindowListTemp As WindowList = New WindowList
                    Dim oMullAbove As Mull = Nothing
                    Dim oMullBelow As Mull = Nothing
                    Dim bCasingAtMullAbove As Boolean = False
                    Dim bCasingAtMullBelow As Boolean = False

                    ' The helper fills the list of windows aligned at the sill for a threshold,
                    ' the mulls above and below, and whether casing sits at each. An empty list
                    ' adds no threshold.
                    GetAlignedAtSillPartInfo(oWindow, "Threshold", oWindowListTemp, oMullAbove, _
                                             oMullBelow, bCasingAtMullAbove, bCasingAtMullBelow)

                    If oWindowListTemp.Count > 0 Then

                        Dim StrValueInteriorSpeciesTemp As String = strValueInteriorSpecies

                        ' Fir, Pine or Oak interior species become Oak for the threshold. Any
                        ' other species is kept.
                        If strValueInteriorSpecies.Contains("Fir") Or strValueInteriorSpecies.Contains("Pine") Or strValueInteriorSpecies = "Oak" Then
                            StrValueInteriorSpeciesTemp = "Oak"
                        Else
                            StrValueInteriorSpeciesTemp = strValueInteriorSpecies
                        End If

                        'Threshold
                        strPartID = "Threshold"
                        strPartNumber = "2603"
                        strPartDescription = _
                            CSSharedFunctions.BOM_CreatePartDescription(strPartID & "(Modified)", _
                            StrValueInteriorSpeciesTemp, "", strJoinType, False)

                        If bCutAngle1 Then

                            oInstrList.AddRange(AddBevelAndEdgeAngleInstructions(dMiteredCornerBevel, 0))

                        ElseIf bCutAngle2 Then

                            oInstrList.AddRange(AddBevelAndEdgeAngleInstructions(0, dMiteredCornerBevel))

                        End If


                        oInstrList.Add(New CommonLibrary.MultilevelBomInstruction("Species", StrValueInteriorSpeciesTemp))

                        oInstrList.Add(New CommonLibrary.MultilevelBomInstruction("Color", strColorInt))

                        'CUSTOM OPTIONS for Setting Ship Loose
                        If CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow.ParentWrapping, _
                        "Casing-Jambs-Trim", "Jambs Applied", True) = "No" Then
                            oInstrList.Add(New CommonLibrary.MultilevelBomInstruction("Ship Loose", "Yes"))
                        End If

                        ' The threshold defaults to -0.875 on both exterior sides, with thickness
                        ' 1.640625 and width 3.984375. Accent Plus and Accent 2.0 use 4.34375.
                        dOffsetExtLeft = -0.875
                        dOffsetExtRight = -0.875
                        dOffsetToCenter = 0
                        dPartMaterialThickness = 1.640625
                        dAtPartWidth = 3.984375

                        If strValueJambType = "Accent Plus" Or strValueJambType = "Accent 2.0" Then
                            dAtPartWidth = 4.34375
                        End If


                        ' The mull above sets the left end and the mull below sets the right end.
                        ' A miter end takes the helper's offset and a 0.5 center offset.
                        ' Otherwise, a casing whose text starts with "Basic" sets half the mull
                        ' width when casing sits at that mull (a 1.5 mull gives 0.75), or 0; other
                        ' casings keep -0.875.
                        If Not oMullAbove Is Nothing Then
                            If bCutAngle2 Then
                                dOffsetExtLeft = CSSharedFunctions.GetMiteredCornerInfo_SideOffset(oWindow, dPartMaterialThickness, dAtPartWidth)
                                dOffsetToCenter = 0.5
                            ElseIf dictMullCasings.ContainsKey(oMullAbove) AndAlso dictMullCasings(oMullAbove).ToString.StartsWith("Basic") Then
                                If bCasingAtMullAbove Then
                                    dOffsetExtLeft = oMullAbove.Width / 2
                                Else
                                    dOffsetExtLeft = 0
                                End If
                            End If
                        End If

                        If Not oMullBelow Is Nothing Then
                            If bCutAngle1 Then
                                dOffsetExtRight = CSSharedFunctions.GetMiteredCornerInfo_SideOffset(oWindow, dPartMaterialThickness, dAtPartWidth)
                                dOffsetToCenter = 0.5
                            ElseIf dictMullCasings.ContainsKey(oMullBelow) AndAlso dictMullCasings(oMullBelow).ToString.StartsWith("Basic") Then
                                If bCasingAtMullBelow Then
                                    dOffsetExtRight = oMullBelow.Width / 2
                                Else
                                    dOffsetExtRight = 0
                                End If
                            End If
                        End If

                        ' The threshold uses 5/8 at the top edge and -7/8 at the top exterior,
                        ' without adding the sill offset, which is zero on this path. It is built
                        ' against oWindow.
                        CSSharedFunctions.CreatePartGeoBOM_GetCompSettings(5 / 8, 0, 0, 0, _
                            -7 / 8, dOffsetExtLeft, 0, dOffsetExtRight, _
                            "", "", "", "", "", "", "", "", "", "SL", "SL", "", "", "", oCompSettings)

                        CSSharedFunctions.CreatePartGeoBOM_CreatePart(strPartDescription, strPartNumber, "Wood Part", strPartID, _
                            dOffsetToCenter, oCompSettings, oWindow, oAssembly, _
                            oSegs, oSeg, oInstrList)
                    End If

                Else
                    CreateBOMParts_VistaLuxe_Sill(oWindow, oAssembly, oSegs, oSeg)
                End If

            End If
        Next nCounter

        ' After the loop, each positive counter becomes one line. The connection barb line carries
        ' a cut length of 2 and the loose accessories flag.
        If nConnectionBarbQty > 0 Then
            dMyAssemblyQty = 2
            oInstrList.Add(New CommonLibrary.MultilevelBomInstruction("Cut Length", dMyAssemblyQty))
            oInstrList.Add(New CommonLibrary.MultilevelBomInstruction("Loose Accessories Hardware", "Yes"))
            CreatePartByLookup(oAssembly, "Vinyl Component", "B5211", "B5211", "Connection Barb", nConnectionBarbQty, "", "Connection Barb", strSequenceCodeFrame, oInstrList, Nothing)
        End If
        ' The three stop holder clip totals are emitted separately, one line per clip type that
        ' was counted.
        If nStopHolderConnectBarbQty > 0 Then
            If bLoosePostKit Then
                oInstrList.Add(New CommonLibrary.MultilevelBomInstruction("Loose Corner Glazing Kit", "Yes"))
            End If
            CreatePartByLookup(oAssembly, "Hardware", "", "5158770", "Interior Stop Holder CS 1-5/8""", nStopHolderConnectBarbQty, "", "Interior Stop Holder Connection Barb", strSequenceCodeFrame, oInstrList, Nothing)
        End If

        If nStopHolderInteriorClipQty > 0 Then
            If bLoosePostKit Then
                oInstrList.Add(New CommonLibrary.MultilevelBomInstruction("Loose Corner Glazing Kit", "Yes"))
            End If
            CreatePartByLookup(oAssembly, "Hardware", "", "5163720", "Interior Stop Holder Clip VL 1-5/8""", nStopHolderInteriorClipQty, "", "Interior Stop Holder Clip", strSequenceCodeFrame, oInstrList, Nothing)
        End If

        If nStopHolderTripleClipQty > 0 Then
            If bLoosePostKit Then
                oInstrList.Add(New CommonLibrary.MultilevelBomInstruction("Loose Corner Glazing Kit", "Yes"))
            End If
            CreatePartByLookup(oAssembly, "Hardware", "", "5167450", "Interior Stop Holder Clip VL Triple 1-5/8""", nStopHolderTripleClipQty, "", "Interior Stop Holder Clip", strSequenceCodeFrame, oInstrList, Nothing)
        End If

        ' The glazing bracket screw total sums the per-holder counts from every standard holder.
        If nGlazingBracketScrewQty > 0 Then
            If bLoosePostKit Then
                oInstrList.Add(New CommonLibrary.MultilevelBomInstruction("Loose Corner Glazing Kit", "Yes"))
            End If
            CreatePartByLookup(oAssembly, "Fastener", "", "5159160", "Screw 7X3/4 PFUSMS, SS", nGlazingBracketScrewQty, "", "Glazing Bracket Screw", strSequenceCodeFrame, oInstrList, Nothing)
        End If

        ' Glazing tape sums every segment of every glass sub-unit, each rounded up by the Round
        ' helper. Left and right segments on a mitered side are skipped when the corner has no
        ' post. Dividing by 1800 converts to rolls (150 feet is 1800 inches), so 3600 gives 2
        ' rolls and 900 gives 0.5.
        If bDeepProfile Then
            Dim dGlazingTapeQty As Single = 0
            For Each oSubUnit As AWindow In CommonConstants.FindSubUnits(oWindow, "Glass")
                '5160380 Powder Coated Glazing Tape
                Dim oCompSegs() As CompSegment = SharedLibrary.CalcComLengthHelpers.CalcCompLengths(SharedLibrary.CalcComLengthHelpers.GetCompSegments(oSubUnit.glass(0).GlassSegments, oSubUnit.WindowType, _
                                    oSubUnit.Facing), New CompSettings)
                For Each oCompSeg As CompSegment In oCompSegs
                    ' AndAlso binds tighter than OrElse, so each orientation pairs only with its
                    ' own side's miter flag.
                    If Not (strMiteredCornerType = "Mitered Corner w/o Post" AndAlso _
                        (oCompSeg.Orientation = Orientation.Left AndAlso bMiteredCornerOnLeftSide OrElse oCompSeg.Orientation = Orientation.Right AndAlso bMiteredCornerOnRightSide)) Then
                        dGlazingTapeQty = dGlazingTapeQty + SharedLibrary.MathHelpers.Round(oCompSeg.CompLength, 1, RoundDirection.Up)
                    End If
                Next oCompSeg
            Next oSubUnit
            If dGlazingTapeQty > 0 Then
                If bLoosePostKit Then
                    oInstrList.Add(New CommonLibrary.MultilevelBomInstruction("Loose Corner Glazing Kit", "Yes"))
                End If
                oInstrList.Add(New CommonLibrary.MultilevelBomInstruction("Cut Length", dGlazingTapeQty))
                dPartQty = dGlazingTapeQty / 1800 ' convert length to roll count
                CreatePartByLookup(oAssembly, "Foam", "", "5160380", _
                    "Glazing Tape .188""x.062""x150'", dPartQty, "", "Glazing Tape", strSequenceCodeFrame, oInstrList, Nothing)
            End If

        End If

        ' Non wood core frames get four nailing pin spring clips per frame.
        If Not bVistaLuxeWoodCore Then
            'Nailing Pin Spring Clip
            CreatePartByLookup(oAssembly, "Hardware", "", "5155510", "Spring Clip", _
                4, "", "Spring Clip", strSequenceCodeFrame, oInstrList, Nothing)
        End If
        ' Wood core frames get one corner key per 90 degree spade end counted in the loop. Other
        ' frame styles leave the number empty, and no key is added.
        If bVistaLuxeWoodCore And nSpadeQty > 0 Then
            strKeyPartNumber = String.Empty
            strPartDescription = String.Empty
            Select Case strValueJambType
                Case "Accent Match Casement/Awning", "Accent Match Door"
                    strPartDescription = "Accent Corner Key"
                    strKeyPartNumber = "5156030"
                Case "Accent Plus", "Accent 2.0", "Flush"
                    strPartDescription = strValueJambType & " Corner Key"
                    strKeyPartNumber = "5157150"
            End Select
            If strKeyPartNumber <> "" Then
                CreatePartByLookup(oAssembly, "Hardware", "", strKeyPartNumber, strPartDescription, _
                    nSpadeQty, "", "Corner Key", strSequenceCodeFrame, oInstrList, Nothing)
            End If
        End If

        ' These final steps run once, after every segment's parts exist: the core instructions,
        ' then the geo-BOM combine across all created parts, then sorting the assembly's parts.
        AddVistaLuxeCoreInstructions(oWindow, oAssembly)
        CSSharedFunctions.CreatePartGeoBom_CombineGeoBomParts(oAssembly)
        oAssembly.Parts.Sort()

    End Sub

End Class
