' Builds the bill of materials for one steel stiffener mull: a fabricated steel part with its
' hole, slot and notch details, a price, review notes, and the loose hardware and wood fillers
' that go with it. Geometry is gathered into a Milenix_SteelMullDetails_Variables object, along
' with helper results for connected windows, connected steel and tack countersinks. Hole positions
' along the run are computed as absolute coordinates, then shifted to be relative to the steel's
' start before they are written as detail text and counted for pricing. All hardware, screw and
' filler parts at the end share one instruction list that is never cleared, so each part receives
' every instruction added before it.
Imports TormeVex
Imports WeltaRia.PKLibrary.SharedLibrary

Partial Public Class BillOfMaterials_Wrapping
    Inherits VSAPKLibrary

    ''' <summary>
    ''' Adds parts to oMullAssembly. The only instruction routed to oParentMullAssembly is the
    ''' "Field Mull Steel" tag. Common supplies the first window, which locates the sub mull group,
    ''' and the pricing lookups.
    ''' </summary>
    Private Sub WoodMullComponentGeoBom_CreateSteelMullParts(Common As AVSACommon, oMull As Mull, ByRef oParentMullAssembly As MultilevelBom, ByRef oMullAssembly As MultilevelBom)
        ' Returns without changes unless the mull is a Steel Stiffener with an answered width
        ' option. This lets later code read CurrentAnswer.BackendName and DisplayName without a
        ' null check.
        If oMull.SelectedMullOption Is Nothing Then Return
        If oMull.SelectedMullOption.BackendName <> "Steel Stiffener" Then Return
        If oMull.CurrentAnswer Is Nothing Then Return

        ' Knee wall info keyed by mull. It supplies the end extensions and the surface that
        ' carries the knee wall at each end, and is read both for this mull and for other mulls in
        ' the pocket check.
        Dim dGeoMullsInfo As Dictionary(Of Mull, CSSharedFunctions.MilenixSteelKneeWallMullInfo)
        Dim oDetails_Variables As Milenix_SteelMullDetails_Variables
        Dim oSteelMullStampInfo As CSSharedFunctions.MilenixSteelMullInfoForAnchorPlateRecessedAtSill
        ' Shared by every hardware, screw and filler part created at the end, and never cleared.
        ' Each Ship Loose / Field Mull Hardware pair added for one part stays on the list for
        ' every later part.
        Dim oPartInstructions As New MultilevelBomInstructionList
        ' A scratch Single reused in turn for the interior mull screw count, the tack screw
        ' target, and each hardware quantity. Each section resets it before use.
        Dim sQuantity As Single = 0.0F
        Dim sJambThickness As Single = 0.0F
        Dim sMullProfile As String = ""
        Dim sAdditionallDetail As String
        sAdditionallDetail = ""

#Region " Steel Mull Information "

        ' Carries the mull, its group, start, end, length, depth, thickness and knee wall flags
        ' through every section below and into the detail X-location helper.
        oDetails_Variables = New Milenix_SteelMullDetails_Variables
        oDetails_Variables.oMull = oMull
        ' The group comes from the first window in Common and not from this mull. The series
        ' counts, pocket check and mull kit check all work on that group.
        oDetails_Variables.oSMG = MullHelpers.GetSMGFromWindow(Common.Windows(0))

        ' Collects every steel stiffener mull in the group that has an answer. The list is split
        ' by whether the answer names "w/ Fillers", so the review notes can find filler and
        ' non-filler mulls that line up.
        Dim oAllMulls As New MullList
        Dim oNonFillerMulls As New MullList
        Dim oFillerMulls As New MullList

        If oDetails_Variables.oSMG IsNot Nothing AndAlso oDetails_Variables.oSMG.Mulls IsNot Nothing Then
            For Each oMull_Tmp As Mull In oDetails_Variables.oSMG.Mulls
                ' This mull appears in these lists too. The countersink merge and the knee wall
                ' scan skip or compare it by reference.
                If oMull_Tmp.SelectedMullOption IsNot Nothing AndAlso oMull_Tmp.SelectedMullOption.BackendName = "Steel Stiffener" AndAlso oMull_Tmp.CurrentAnswer IsNot Nothing Then
                    oAllMulls.Add(oMull_Tmp)
                    If oMull_Tmp.CurrentAnswer.BackendName.Contains("w/ Fillers") Then
                        oFillerMulls.Add(oMull_Tmp)
                    Else
                        oNonFillerMulls.Add(oMull_Tmp)
                    End If
                End If
            Next
        End If

        ' Mull thickness is the dimension across the run: height for a horizontal mull, width for
        ' a vertical one. Any other orientation leaves it as the variables object had it.
        Select Case oMull.MullOrientation
            Case MullOrientations.Horizontal
                oDetails_Variables.sMullThickness = oMull.Height
            Case MullOrientations.Vertical
                oDetails_Variables.sMullThickness = oMull.Width
        End Select

        ' With fillers, the steel is 1/8 thinner on each face, leaving room for the two wood
        ' fillers added at the end. For example, a 0.75 mull gives 0.75 + (-0.125 × 2) = 0.5,
        ' which picks the -50 stiffener family. Without fillers the steel keeps the full mull
        ' thickness.
        oDetails_Variables.sSteelThickness = oDetails_Variables.sMullThickness

        If oMull.CurrentAnswer IsNot Nothing AndAlso oMull.CurrentAnswer.BackendName.Contains("w/ Fillers") Then
            oDetails_Variables.sSteelThicknessOffset = -0.125F
            oDetails_Variables.sSteelThickness = oDetails_Variables.sSteelThickness + oDetails_Variables.sSteelThicknessOffset * 2.0F
        End If

        ' Depth is read from the answer's backend text, and only these four depths are recognized.
        ' An answer naming none of them leaves sMullDepth as the variables object had it.
        If oMull.CurrentAnswer IsNot Nothing Then
            If oMull.CurrentAnswer.BackendName.Contains("3-1/2"" Depth") Then
                oDetails_Variables.sMullDepth = 3.5F
            ElseIf oMull.CurrentAnswer.BackendName.Contains("4-1/2"" Depth") Then
                oDetails_Variables.sMullDepth = 4.5F
            ElseIf oMull.CurrentAnswer.BackendName.Contains("5-1/2"" Depth") Then
                oDetails_Variables.sMullDepth = 5.5F
            ElseIf oMull.CurrentAnswer.BackendName.Contains("6-1/2"" Depth") Then
                oDetails_Variables.sMullDepth = 6.5F
            End If
        End If

        ' Counts the group's windows by series category to set the SMG_bIsAll* flags. Each flag is
        ' True only when every window in the group falls into that one category, so an empty or
        ' mixed group sets none.
        If oDetails_Variables.oSMG IsNot Nothing Then
            Dim iQtyWindow_VL As Integer = 0
            Dim iQtyWindow_VLComp As Integer = 0
            Dim iQtyWindow_Ultra As Integer = 0
            Dim iQtyWindow_CladClassic As Integer = 0
            Dim iQtyWindow_Heritage As Integer = 0

            ' VistaLuxe windows are split into true VistaLuxe and complementary products. Every
            ' other series is counted at most once, in the branches below.
            For Each oWID_Tmp As AWindow In oDetails_Variables.oSMG.WIDs
                If oWID_Tmp.SeriesName = "VistaLuxe Collection" Then
                    If CSSharedFunctions.CC_IsComplementaryProducts(oWID_Tmp) Then
                        iQtyWindow_VLComp += 1
                    Else
                        iQtyWindow_VL += 1
                    End If
                ElseIf oWID_Tmp.SeriesName = "Ultra Series" Then
                    iQtyWindow_Ultra += 1
                Else
                    ' And binds tighter than Or here. Every Classic Series window therefore counts
                    ' as clad classic, while a Heritage Series window counts only when its Clad
                    ' Profile answer is Yes; any other Heritage window falls to the next branch.
                    If oWID_Tmp.SeriesName = "Classic Series" Or
                       oWID_Tmp.SeriesName = "Heritage Series" And
                       CSSharedFunctions.GetQuestionCurrentBackEndValue(oWID_Tmp, "Unit", "Clad Profile", True, "") = "Yes" Then
                        iQtyWindow_CladClassic += 1
                    ElseIf oWID_Tmp.SeriesName = "Heritage Series" Then
                        iQtyWindow_Heritage += 1
                    End If
                End If
            Next

            ' The count must be above zero and equal the group's window count. For example, 3
            ' VistaLuxe windows in a group of 3 set SMG_bIsAllTrueVL, but 3 of 4 do not.
            If iQtyWindow_VL > 0 AndAlso iQtyWindow_VL = oDetails_Variables.oSMG.WIDs.Count Then
                oDetails_Variables.SMG_bIsAllTrueVL = True
            End If
            If iQtyWindow_VLComp > 0 AndAlso iQtyWindow_VLComp = oDetails_Variables.oSMG.WIDs.Count Then
                oDetails_Variables.SMG_bIsAllVLComp = True
            End If
            If iQtyWindow_Ultra > 0 AndAlso iQtyWindow_Ultra = oDetails_Variables.oSMG.WIDs.Count Then
                oDetails_Variables.SMG_bIsAllUltra = True
            End If
            If iQtyWindow_CladClassic > 0 AndAlso iQtyWindow_CladClassic = oDetails_Variables.oSMG.WIDs.Count Then
                oDetails_Variables.SMG_bIsAllClassic = True
            End If
            If iQtyWindow_Heritage > 0 AndAlso iQtyWindow_Heritage = oDetails_Variables.oSMG.WIDs.Count Then
                oDetails_Variables.SMG_bIsAllHeritage = True
            End If
        End If

        ' Both helpers return lookups for the whole group. The knee wall dictionary drives end
        ' extensions, knee wall holes and the pocket check. The stamp info lists the mulls whose
        ' sill end is recessed for an anchor plate.
        dGeoMullsInfo = CSSharedFunctions.GetSteelKneeWallMullInfo(oDetails_Variables.oSMG)
        oSteelMullStampInfo = CSSharedFunctions.GetSteelMullInfoForAnchorPlateRecessedAtSill(oDetails_Variables.oSMG)

        ' The End1/End2 arguments are passed in swapped order for a vertical mull, so there the
        ' helper's first result lands in bEndsWithinMull_End2. These flags later decide which ends
        ' get anchors.
        Select Case oMull.MullOrientation
            Case MullOrientations.Horizontal
                GetMullInfo_EndsWithinMull(oMull, oDetails_Variables.bEndsWithinMull_End1, oDetails_Variables.bEndsWithinMull_End2)
            Case MullOrientations.Vertical
                GetMullInfo_EndsWithinMull(oMull, oDetails_Variables.bEndsWithinMull_End2, oDetails_Variables.bEndsWithinMull_End1)
        End Select

        Dim oConnectedWindowInfo As Milenix_SteelMullDetails_ConnectedWindowInfo
        ' The helper splits the windows touching this mull into surface A and surface B lists plus
        ' a combined list. Later steps treat index 0 and the last index of each surface list as
        ' the windows at the mull's start and end.
        oConnectedWindowInfo = WoodMullComponentGeoBom_CreateSteelMullParts_GetConnectedWindowInfo(oMull, dGeoMullsInfo)
        oDetails_Variables.oWList_SurfaceA.AddRange(oConnectedWindowInfo.oWList_SurfaceA)
        oDetails_Variables.oWList_SurfaceB.AddRange(oConnectedWindowInfo.oWList_SurfaceB)
        oDetails_Variables.oWList_All.AddRange(oConnectedWindowInfo.oWList_All)

        ' Jamb depth is read only from the wrapping of the first connected window. It feeds the
        ' heavy-panel hinge check and the anchor clip size; with no connected windows the text
        ' stays empty.
        Dim sJambDepth_Text As String = ""
        If oDetails_Variables.oWList_All.Count > 0 Then
            sJambDepth_Text = CSSharedFunctions.GetQuestionCurrentBackEndValue(CType(oDetails_Variables.oWList_All(0).ParentWrapping, VSAWrapping), "Casing-Jambs-Trim", "Jamb Depth", True, "")
        End If

        Dim sJambDepth As Single = CSng(CommonConstants.Frac2Num(sJambDepth_Text))

        ' Any one connected VistaLuxe window that is not a complementary product sets
        ' bIsAnyTrueVL. The flag switches screw part numbers and the head jamb anchor type, and
        ' enables the hinge hole section.
        For Each oWID As AWindow In oDetails_Variables.oWList_All
            If oWID.SeriesName = "VistaLuxe Collection" AndAlso Not CSSharedFunctions.CC_IsComplementaryProducts(oWID) Then
                oDetails_Variables.bIsAnyTrueVL = True
            End If
        Next

#Region " Set Start, End, Length "

        ' Start and end are taken along the run: X for a horizontal mull, Y for a vertical one.
        Select Case oMull.MullOrientation
            Case MullOrientations.Horizontal
                oDetails_Variables.sMullStart = oMull.StartX
                oDetails_Variables.sMullEnd = oMull.EndX
            Case MullOrientations.Vertical
                oDetails_Variables.sMullStart = oMull.StartY
                oDetails_Variables.sMullEnd = oMull.EndY
        End Select

        Dim oGeoMullInfo As CSSharedFunctions.MilenixSteelKneeWallMullInfo
        ' A knee wall mull reaches past its geometry by sExtendEnd1 and sExtendEnd2, and records
        ' which surface carries the knee wall at each end. A mull missing from the dictionary
        ' keeps zero add-ons, and bIsKneeWall stays False.
        If dGeoMullsInfo.ContainsKey(oMull) Then
            oGeoMullInfo = dGeoMullsInfo(oMull)
            oDetails_Variables.sMullStartAddOn = oGeoMullInfo.sExtendEnd1
            oDetails_Variables.sMullEndAddOn = oGeoMullInfo.sExtendEnd2

            ' bIsKneeWall is what later allows knee wall holes, together with the mull being of
            ' the Mull type.
            oDetails_Variables.bIsKneeWall = True

            oDetails_Variables.bKneeWallOnSurfaceA_End1 = oGeoMullInfo.bKneeWallOnSurfaceA_End1
            oDetails_Variables.bKneeWallOnSurfaceA_End2 = oGeoMullInfo.bKneeWallOnSurfaceA_End2
            oDetails_Variables.bKneeWallOnSurfaceB_End1 = oGeoMullInfo.bKneeWallOnSurfaceB_End1
            oDetails_Variables.bKneeWallOnSurfaceB_End2 = oGeoMullInfo.bKneeWallOnSurfaceB_End2
        End If

        ' The extensions lengthen the steel at both ends. For example, StartY 10, EndY 80 and
        ' extensions of 20 and 0 give a start of -10 and an end of 80.
        oDetails_Variables.sMullStart -= oDetails_Variables.sMullStartAddOn
        oDetails_Variables.sMullEnd += oDetails_Variables.sMullEndAddOn

        ' A vertical mull may be trimmed at its end when the last window on both surfaces has no
        ' mull above it. The trim brings the end down to the smaller of the A window's
        ' left-segment end Y and the B window's right-segment start Y.
        Select Case oMull.MullOrientation
            Case MullOrientations.Vertical
                If oDetails_Variables.oWList_SurfaceB.Count > 0 AndAlso oDetails_Variables.oWList_SurfaceB(oDetails_Variables.oWList_SurfaceB.Count - 1).TopMulls.Count = 0 AndAlso
                    oDetails_Variables.oWList_SurfaceA.Count > 0 AndAlso oDetails_Variables.oWList_SurfaceA(oDetails_Variables.oWList_SurfaceA.Count - 1).TopMulls.Count = 0 Then

                    ' Each window's comp segments are fetched on their own and rotated. Only the
                    ' Left segment of the A window and the Right segment of the B window are read.
                    Dim oCompSegs_LastWindowOnSurfaceA() As CompSegment = CSSharedFunctions.RotateCompSegments(CSSharedFunctions.GetConfigurationsCompSegs_ADPTempWorkaround(New WindowList(New AWindow() {oDetails_Variables.oWList_SurfaceA(oDetails_Variables.oWList_SurfaceA.Count - 1)}), False, True, True))
                    Dim oCompSegs_LastWindowOnSurfaceB() As CompSegment = CSSharedFunctions.RotateCompSegments(CSSharedFunctions.GetConfigurationsCompSegs_ADPTempWorkaround(New WindowList(New AWindow() {oDetails_Variables.oWList_SurfaceB(oDetails_Variables.oWList_SurfaceB.Count - 1)}), False, True, True))

                    If oCompSegs_LastWindowOnSurfaceA IsNot Nothing AndAlso oCompSegs_LastWindowOnSurfaceB IsNot Nothing Then
                        For Each oCS_SA As CompSegment In oCompSegs_LastWindowOnSurfaceA
                            If oCS_SA.Orientation = Orientation.Left Then
                                For Each oCS_SB As CompSegment In oCompSegs_LastWindowOnSurfaceB
                                    If oCS_SB.Orientation = Orientation.Right Then
                                        ' The end is trimmed only when it reaches past that point
                                        ' by more than SinglesAreEqual allows. For example, EndY
                                        ' 80 and a segment point of 79.25 give an amount of 0.75.
                                        If Not CommonConstants.SinglesAreEqual(oMull.EndY, Math.Min(oCS_SA.EndPoint.Y, oCS_SB.StartPoint.Y)) AndAlso oMull.EndY > Math.Min(oCS_SA.EndPoint.Y, oCS_SB.StartPoint.Y) Then
                                            Dim sAddOnAmount As Single
                                            sAddOnAmount = oMull.EndY - Math.Min(oCS_SA.EndPoint.Y, oCS_SB.StartPoint.Y)
                                            ' If a knee wall extension was already added to
                                            ' sMullEnd, the amount is folded into sMullEndAddOn
                                            ' instead. sMullEnd then keeps the extension, while
                                            ' the End 2 knee wall hole span computed later grows
                                            ' by the amount. Otherwise sMullEnd itself drops by
                                            ' the amount.
                                            If oDetails_Variables.sMullEndAddOn <> 0.0F Then
                                                oDetails_Variables.sMullEndAddOn += sAddOnAmount
                                            Else
                                                oDetails_Variables.sMullEnd -= sAddOnAmount
                                            End If
                                        End If
                                        ' Only the first Right segment on surface B and the first
                                        ' Left segment on surface A are used.
                                        Exit For
                                    End If
                                Next
                                Exit For
                            End If
                        Next
                    End If
                End If
        End Select

        ' Each end is pulled in by 1/32 by default. Because the start offset is subtracted and the
        ' end offset added, a negative value shortens the steel at both ends. For example, StartY
        ' 10 and EndY 80 become 10.03125 and 79.96875, a length of 69.9375.
        Dim iEndOffsetAmount As Single = -0.03125F

        oDetails_Variables.sMullStartOffset = iEndOffsetAmount
        oDetails_Variables.sMullEndOffset = iEndOffsetAmount
        Select Case oMull.MullOrientation
            Case MullOrientations.Vertical
                ' A vertical mull recessed at the sill is pulled in a further 1/4 at its start.
                ' The same mull then starts at 10.28125 and has a length of 69.6875.
                If oSteelMullStampInfo.MullsWithRecessOnSill.Contains(oMull) Then
                    oDetails_Variables.sMullStartOffset = -0.25F - 0.03125F
                End If
        End Select

        ' The offsets stay in sMullStartOffset and sMullEndOffset after being applied, because the
        ' knee wall hole spans add them to the add-ons again.
        oDetails_Variables.sMullStart -= oDetails_Variables.sMullStartOffset
        oDetails_Variables.sMullEnd += oDetails_Variables.sMullEndOffset

        ' sMullLength is the steel's cut length, and every detail Y location is later made
        ' relative to sMullStart. Both therefore rely on the add-ons, trim and offsets being final
        ' at this point.
        oDetails_Variables.sMullLength = oDetails_Variables.sMullEnd - oDetails_Variables.sMullStart

#End Region 'Set Start, End, Length

#Region " Condition - Surface A and B - Condition Single Edge Segments "

        ' For each surface, the jamb thickness is the smallest value over that surface's windows,
        ' kept separately for mull screws and tack screws. These values size the screws at the
        ' end.
        Dim sJambThickness_MullA As Single = 0.0F
        Dim sJambThickness_MullB As Single = 0.0F
        Dim sJambThickness_TackA As Single = 0.0F
        Dim sJambThickness_TackB As Single = 0.0F

        ' Each entry is a pair of run coordinates covering one edge segment of a window on that
        ' surface. Pairs from the two surfaces are intersected below to find stretches where
        ' windows sit on both sides of the mull.
        Dim oEndCoords_SurfaceA As New List(Of Single())
        Dim oEndCoords_SurfaceB As New List(Of Single())

        Select Case oMull.MullOrientation

            Case MullOrientations.Horizontal
                ' Horizontal mull: surface A windows contribute their Top segments and surface B
                ' windows their Bottom segments.
                For Each oWID As AWindow In oDetails_Variables.oWList_SurfaceA

                    Dim bIsExteriorDoor As Boolean = CSSharedFunctions.CC_IsExteriorDoor(oWID)
                    Dim bIsAllStat As Boolean = CSSharedFunctions.CC_IsAllStat(oWID)
                    Dim sNumPanelsWide As Single = 0.0F

                    ' The panel count comes from the window set's layout question. A missing
                    ' window set or question leaves it 0, which keeps the window on the
                    ' whole-segment branch.
                    If oWID.ParentWindowset IsNot Nothing AndAlso oWID.ParentWindowset.LayoutQuestions("Number of Panels Wide") IsNot Nothing Then
                        sNumPanelsWide = oWID.ParentWindowset.LayoutQuestions("Number of Panels Wide").CurrentFloatValue
                    End If

                    Dim oCompSegs() As CompSegment = CSSharedFunctions.RotateCompSegments(CSSharedFunctions.GetConfigurationsCompSegs_ADPTempWorkaround(New WindowList(New AWindow() {oWID}), False, False, True))

                    If oCompSegs IsNot Nothing Then
                        For Each oCS As CompSegment In oCompSegs
                            If oCS.Orientation = Orientation.Top Then
                                ' An operable exterior door more than one panel wide has its top
                                ' segment split per panel, so each panel edge becomes a separate
                                ' range.
                                If bIsExteriorDoor And Not bIsAllStat And sNumPanelsWide > 1.0F Then
                                    Dim oTackList As WindowList = oWID.SubUnits.GetByType(SubUnitTypes.TackType)

                                    ' With exactly one tack per panel, and the panel count above
                                    ' 1, each tack has a neighbour. The ranges then split at the
                                    ' middle of each gap between neighbouring tacks. For example,
                                    ' tacks ending at 30 and starting at 32 split at 31, giving
                                    ' segment start to 31 and 31 to segment end.
                                    If oTackList IsNot Nothing AndAlso oTackList.Count = sNumPanelsWide Then
                                        For iTack As Integer = 0 To oTackList.Count - 1
                                            If iTack = 0 Then
                                                oEndCoords_SurfaceA.Add({oCS.StartPoint.X, oTackList(iTack).EndX + (oTackList(iTack + 1).StartX - oTackList(iTack).EndX) / 2.0F})
                                            ElseIf iTack = oTackList.Count - 1 Then
                                                oEndCoords_SurfaceA.Add({oTackList(iTack).StartX - (oTackList(iTack).StartX - oTackList(iTack - 1).EndX) / 2.0F, oCS.EndPoint.X})
                                            Else
                                                oEndCoords_SurfaceA.Add({oTackList(iTack).StartX - (oTackList(iTack).StartX - oTackList(iTack - 1).EndX) / 2.0F, oTackList(iTack).EndX + (oTackList(iTack + 1).StartX - oTackList(iTack).EndX) / 2.0F})
                                            End If
                                        Next
                                    Else
                                        ' Without a matching tack count the segment is cut into
                                        ' equal panels. For example, a 0 to 60 segment with 2
                                        ' panels gives 0 to 30 and 30 to 60.
                                        For iPanel As Integer = 0 To CInt(sNumPanelsWide - 1.0F)
                                            oEndCoords_SurfaceA.Add({oCS.StartPoint.X + (oCS.EndPoint.X - oCS.StartPoint.X) / sNumPanelsWide * iPanel, oCS.StartPoint.X + (oCS.EndPoint.X - oCS.StartPoint.X) / sNumPanelsWide * (iPanel + 1)})
                                        Next
                                    End If
                                Else
                                    ' Any other window on surface A contributes its whole top
                                    ' segment as one range.
                                    oEndCoords_SurfaceA.Add({oCS.StartPoint.X, oCS.EndPoint.X})
                                End If
                            End If
                        Next
                    End If

                    ' The first window on the surface always sets the minimum, so the starting
                    ' value of 0 never wins. Each later window replaces it only when its jamb is
                    ' thinner.
                    sJambThickness = WoodMullComponentGeoBom_CreateSteelMullParts_GetJambThickness(oMull, oWID, "Top", "Mull")
                    If sJambThickness < sJambThickness_MullA Or oWID Is oDetails_Variables.oWList_SurfaceA(0) Then
                        sJambThickness_MullA = sJambThickness
                    End If

                    sJambThickness = WoodMullComponentGeoBom_CreateSteelMullParts_GetJambThickness(oMull, oWID, "Top", "Tack")
                    If sJambThickness < sJambThickness_TackA Or oWID Is oDetails_Variables.oWList_SurfaceA(0) Then
                        sJambThickness_TackA = sJambThickness
                    End If
                Next

                For Each oWID As AWindow In oDetails_Variables.oWList_SurfaceB

                    Dim oCompSegs() As CompSegment = CSSharedFunctions.RotateCompSegments(CSSharedFunctions.GetConfigurationsCompSegs_ADPTempWorkaround(New WindowList(New AWindow() {oWID}), False, False, True))

                    If oCompSegs IsNot Nothing Then
                        For Each oCS As CompSegment In oCompSegs
                            If oCS.Orientation = Orientation.Bottom Then
                                ' Bottom segments are stored end point first, the reverse of the
                                ' surface A top segments.
                                oEndCoords_SurfaceB.Add({oCS.EndPoint.X, oCS.StartPoint.X})
                            End If
                        Next
                    End If

                    sJambThickness = WoodMullComponentGeoBom_CreateSteelMullParts_GetJambThickness(oMull, oWID, "Bottom", "Mull")
                    If sJambThickness < sJambThickness_MullB Or oWID Is oDetails_Variables.oWList_SurfaceB(0) Then
                        sJambThickness_MullB = sJambThickness
                    End If

                    sJambThickness = WoodMullComponentGeoBom_CreateSteelMullParts_GetJambThickness(oMull, oWID, "Bottom", "Tack")
                    If sJambThickness < sJambThickness_TackB Or oWID Is oDetails_Variables.oWList_SurfaceB(0) Then
                        sJambThickness_TackB = sJambThickness
                    End If
                Next

            ' Vertical mull: surface A windows contribute their Left segments and surface B
            ' windows their Right segments. Each pair is shifted by the window's floor sill
            ' offset.
            Case MullOrientations.Vertical
                For Each oWID As AWindow In oDetails_Variables.oWList_SurfaceA

                    ' The floor sill offset comes from a custom value on the window's own common
                    ' object, and can differ between windows on the same surface.
                    Dim sOffset As Single = CSSharedFunctions.CustomValue("ReturnFloorSillOffset", oWID.ParentCommon, oWID)

                    Dim oCompSegs() As CompSegment = CSSharedFunctions.RotateCompSegments(CSSharedFunctions.GetConfigurationsCompSegs_ADPTempWorkaround(New WindowList(New AWindow() {oWID}), False, False, True))

                    If oCompSegs IsNot Nothing Then
                        For Each oCS As CompSegment In oCompSegs
                            If oCS.Orientation = Orientation.Left Then
                                ' The offset is added to the first coordinate of the pair, the
                                ' segment's start point Y.
                                oEndCoords_SurfaceA.Add({oCS.StartPoint.Y + sOffset, oCS.EndPoint.Y})
                            End If
                        Next
                    End If

                    ' The jamb side passed to the helper matches the segment side read above: Left
                    ' for surface A, Right for surface B, and Top/Bottom for horizontal mulls.
                    sJambThickness = WoodMullComponentGeoBom_CreateSteelMullParts_GetJambThickness(oMull, oWID, "Left", "Mull")
                    If sJambThickness < sJambThickness_MullA Or oWID Is oDetails_Variables.oWList_SurfaceA(0) Then
                        sJambThickness_MullA = sJambThickness
                    End If

                    sJambThickness = WoodMullComponentGeoBom_CreateSteelMullParts_GetJambThickness(oMull, oWID, "Left", "Tack")
                    If sJambThickness < sJambThickness_TackA Or oWID Is oDetails_Variables.oWList_SurfaceA(0) Then
                        sJambThickness_TackA = sJambThickness
                    End If
                Next

                For Each oWID As AWindow In oDetails_Variables.oWList_SurfaceB

                    Dim sOffset As Single = CSSharedFunctions.CustomValue("ReturnFloorSillOffset", oWID.ParentCommon, oWID)

                    Dim oCompSegs() As CompSegment = CSSharedFunctions.RotateCompSegments(CSSharedFunctions.GetConfigurationsCompSegs_ADPTempWorkaround(New WindowList(New AWindow() {oWID}), False, False, True))

                    If oCompSegs IsNot Nothing Then
                        For Each oCS As CompSegment In oCompSegs
                            If oCS.Orientation = Orientation.Right Then
                                ' For surface B the pair is stored end point first, and the offset
                                ' goes on that first value.
                                oEndCoords_SurfaceB.Add({oCS.EndPoint.Y + sOffset, oCS.StartPoint.Y})
                            End If
                        Next
                    End If

                    sJambThickness = WoodMullComponentGeoBom_CreateSteelMullParts_GetJambThickness(oMull, oWID, "Right", "Mull")
                    If sJambThickness < sJambThickness_MullB Or oWID Is oDetails_Variables.oWList_SurfaceB(0) Then
                        sJambThickness_MullB = sJambThickness
                    End If

                    sJambThickness = WoodMullComponentGeoBom_CreateSteelMullParts_GetJambThickness(oMull, oWID, "Right", "Tack")
                    If sJambThickness < sJambThickness_TackB Or oWID Is oDetails_Variables.oWList_SurfaceB(0) Then
                        sJambThickness_TackB = sJambThickness
                    End If
                Next

        End Select

        'Condition the edges if they overlap
        Dim oEndCoords_Overlap As New List(Of Single())
        ' Every surface A range is tested against every surface B range. The overlap list keeps
        ' nested-loop order and is not sorted, which matters to the tack screw code that reads its
        ' first and last entries.
        For Each vEnd_SurfaceA As Single() In oEndCoords_SurfaceA
            For Each vEnd_SurfaceB As Single() In oEndCoords_SurfaceB

                ' The intersection length of the two ranges is the smaller maximum minus the
                ' larger minimum. For example, 0 to 40 and 30 to 70 give 40 - 30 = 10; disjoint or
                ' touching ranges give 0 or less.
                Dim sIntersection As Single = Math.Min(Math.Max(vEnd_SurfaceA(0), vEnd_SurfaceA(1)), Math.Max(vEnd_SurfaceB(0), vEnd_SurfaceB(1))) - Math.Max(Math.Min(vEnd_SurfaceA(0), vEnd_SurfaceA(1)), Math.Min(vEnd_SurfaceB(0), vEnd_SurfaceB(1)))

                ' A positive length that SinglesAreEqual treats as zero is skipped, so ranges that
                ' only touch add nothing.
                If Not CommonConstants.SinglesAreEqual(sIntersection, 0.0F) AndAlso sIntersection > 0.0F Then

                    ' The combined range takes the larger first value and the smaller second value
                    ' of the two pairs, so it expects each pair to hold its lower coordinate
                    ' first.
                    Dim vEnd_Combined As Single() = {Math.Max(vEnd_SurfaceA(0), vEnd_SurfaceB(0)), Math.Min(vEnd_SurfaceA(1), vEnd_SurfaceB(1))}

                    ' The combined range is then tested against the steel's start and end, and
                    ' clipped to them. With a mull from 10.03125 to 69.96875, an overlap of 30 to
                    ' 40 stays 30 to 40, while 5 to 20 becomes 10.03125 to 20.
                    Dim sIntersectionWithMull As Single = Math.Min(Math.Max(vEnd_Combined(0), vEnd_Combined(1)), Math.Max(oDetails_Variables.sMullStart, oDetails_Variables.sMullEnd)) - Math.Max(Math.Min(vEnd_Combined(0), vEnd_Combined(1)), Math.Min(oDetails_Variables.sMullStart, oDetails_Variables.sMullEnd))

                    If Not CommonConstants.SinglesAreEqual(sIntersectionWithMull, 0.0F) AndAlso sIntersectionWithMull > 0.0F Then
                        oEndCoords_Overlap.Add({Math.Max(vEnd_Combined(0), oDetails_Variables.sMullStart), Math.Min(vEnd_Combined(1), oDetails_Variables.sMullEnd)})
                    End If
                End If
            Next
        Next

#End Region 'Condition - Surface A and B - Condition Single Edge Segments

#Region " Connected Steel and Tack Countersink "

        Dim oConnectedSteelInfo As Milenix_SteelMullDetails_ConnectedSteelInfo
        Dim oTackCountersinkInfo As Milenix_SteelMullDetails_TackCountersinkInfo

        ' Connected steel info supplies the 3-way and 4-way pin locations and pin counts. Tack
        ' countersink info decides which surface gets the tack screw countersink and carries the
        ' two override flags.
        oConnectedSteelInfo = WoodMullComponentGeoBom_CreateSteelMullParts_GetConnectedSteelInfo(oMull, oDetails_Variables.oWList_SurfaceA, oDetails_Variables.oWList_SurfaceB)
        oTackCountersinkInfo = WoodMullComponentGeoBom_CreateSteelMullParts_GetTackCountersinkInfo(oMull, oDetails_Variables.oSMG, dGeoMullsInfo, oConnectedWindowInfo, oConnectedSteelInfo)

        ' For a mull-type mull, the override flags of every other mull-type steel mull with the
        ' same orientation are merged into this one. An override raised by any such mull is
        ' therefore raised here too.
        If oMull.MullType = MullTypes.Mull Then
            Dim bFoundOtherMulls As Boolean = False
            For Each oOtherMull As Mull In oAllMulls
                If oOtherMull IsNot oMull AndAlso oOtherMull.MullType = MullTypes.Mull AndAlso oOtherMull.MullOrientation = oMull.MullOrientation Then
                    bFoundOtherMulls = True
                    ' Each other mull's window, steel and countersink info is recomputed in full
                    ' here, using the same helpers as for this mull.
                    Dim oOtherWindowInfo As Milenix_SteelMullDetails_ConnectedWindowInfo = WoodMullComponentGeoBom_CreateSteelMullParts_GetConnectedWindowInfo(oOtherMull, dGeoMullsInfo)
                    Dim oOtherSteelInfo As Milenix_SteelMullDetails_ConnectedSteelInfo = WoodMullComponentGeoBom_CreateSteelMullParts_GetConnectedSteelInfo(oOtherMull, oOtherWindowInfo.oWList_SurfaceA, oOtherWindowInfo.oWList_SurfaceB)
                    Dim oOtherCountersinkInfo As Milenix_SteelMullDetails_TackCountersinkInfo = WoodMullComponentGeoBom_CreateSteelMullParts_GetTackCountersinkInfo(oOtherMull, oDetails_Variables.oSMG, dGeoMullsInfo, oOtherWindowInfo, oOtherSteelInfo)
                    If oOtherCountersinkInfo.bOverrideTackCountersinkOnSurfaceA Then
                        oTackCountersinkInfo.bOverrideTackCountersinkOnSurfaceA = True
                    End If
                    If oOtherCountersinkInfo.bOverrideTackCountersinkOnSurfaceB Then
                        oTackCountersinkInfo.bOverrideTackCountersinkOnSurfaceB = True
                    End If
                End If
            Next

            ' The merge only changes the surface when other mulls were found. An override on one
            ' surface alone forces the countersink to that surface. Overrides on both or neither
            ' leave the helper's choice, and both overrides later add a review note.
            If bFoundOtherMulls Then
                If oTackCountersinkInfo.bOverrideTackCountersinkOnSurfaceA And Not oTackCountersinkInfo.bOverrideTackCountersinkOnSurfaceB Then
                    oTackCountersinkInfo.bIsTackCountersinkOnSurfaceA = True
                ElseIf Not oTackCountersinkInfo.bOverrideTackCountersinkOnSurfaceA And oTackCountersinkInfo.bOverrideTackCountersinkOnSurfaceB Then
                    oTackCountersinkInfo.bIsTackCountersinkOnSurfaceA = False
                End If
            End If
        End If

        ' Only the countersink surface is copied to the variables object; it picks the "(Surface
        ' A)" or "(Surface B)" text in the tack screw detail.
        oDetails_Variables.bIsTackCountersinkOnSurfaceA = oTackCountersinkInfo.bIsTackCountersinkOnSurfaceA

#End Region 'Connected Steel and Tack Countersink

#Region " Door Sill Notch "

        ' A notch at End 1 is added when the first window on each surface of a vertical mull is an
        ' inswing exterior door of Heritage, Classic or Ultra Series. Both must also have a door
        ' sill that is not ADA, not "No Sill" and not blank, and both windows must start at the
        ' same height.
        Dim bAddDoorSillNotch As Boolean = False
        If oMull.MullOrientation = MullOrientations.Vertical Then
            Dim oSillWindows As New WindowList
            ' The first window of each list is the one at the mull's start. A surface with no
            ' windows adds nothing, so with one surface empty the notch cannot be added.
            If oDetails_Variables.oWList_SurfaceA.Count > 0 Then
                oSillWindows.Add(oDetails_Variables.oWList_SurfaceA(0))
            End If
            If oDetails_Variables.oWList_SurfaceB.Count > 0 Then
                oSillWindows.Add(oDetails_Variables.oWList_SurfaceB(0))
            End If

            Dim bSillOnSurfaceA As Boolean = False
            Dim bSillOnSurfaceB As Boolean = False
            Dim bSameSillHeight As Boolean = True

            For iWindow As Integer = 0 To oSillWindows.Count - 1
                Dim oSillWindow As AWindow = oSillWindows(iWindow)
                Dim sSeriesName As String = oSillWindow.SeriesName
                Dim bIsDoor As Boolean = CSSharedFunctions.CC_IsExteriorDoor(oSillWindow)
                Dim sOperation As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(oSillWindow, "Unit", "Operation", True, "")

                If bIsDoor AndAlso sOperation = "Inswing" AndAlso (sSeriesName = "Heritage Series" Or sSeriesName = "Classic Series" Or sSeriesName = "Ultra Series") Then
                    Dim sDoorSill As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(CType(oSillWindow.ParentWrapping, VSAWrapping), "Casing-Jambs-Trim", "Door Sill", True, "")
                    ' The door sill is read from each window's wrapping; a value starting "ADA-"
                    ' rules out the notch just as "No Sill" or a blank value does.
                    If Not (sDoorSill.StartsWith("ADA-") Or sDoorSill = "No Sill" Or sDoorSill = "") Then
                        Select Case iWindow
                            Case 0
                                bSillOnSurfaceA = True
                            Case 1
                                bSillOnSurfaceB = True
                        End Select
                    End If
                End If

                ' Heights are compared with SinglesAreEqual against the surface A window.
                If iWindow > 0 AndAlso Not CommonConstants.SinglesAreEqual(oSillWindows(0).StartY, oSillWindow.StartY) Then
                    bSameSillHeight = False
                End If

                ' The notch flag is tested after each window, so it can only turn on once the
                ' second window has set bSillOnSurfaceB and passed the height comparison.
                If bSameSillHeight And bSillOnSurfaceA And bSillOnSurfaceB Then
                    bAddDoorSillNotch = True
                End If
            Next
        End If

#End Region 'Door Sill Notch

#Region " Hinge Screw Locations "

        ' Hinge holes are grouped by X location across the steel depth, and each key holds the Y
        ' positions along the run. SortedDictionary keeps the detail lines in increasing X order.
        Dim d_HingePatternLocations As New SortedDictionary(Of Single, List(Of Single))
        Dim bHingeHolesTBD As Boolean = False

        ' Hinge holes are only placed on vertical mulls that touch at least one true VistaLuxe
        ' window.
        If oDetails_Variables.bIsAnyTrueVL Then
            Select Case oMull.MullOrientation
                Case MullOrientations.Vertical
                    ' Side 1 scans surface B doors and side 2 scans surface A doors. A surface B
                    ' door qualifies when hinged L, ASL, AL or AR, and a surface A door when
                    ' hinged R, SAR, AL or AR. In both cases it must be an inswing exterior door
                    ' that is not all stationary and not a complementary product.
                    For iSide As Integer = 1 To 2
                        Dim oSideWindows As New WindowList
                        Select Case iSide
                            Case 1
                                oSideWindows.AddRange(oDetails_Variables.oWList_SurfaceB)
                            Case 2
                                oSideWindows.AddRange(oDetails_Variables.oWList_SurfaceA)
                        End Select

                        For Each oDoor As AWindow In oSideWindows
                            If CSSharedFunctions.CC_IsExteriorDoor(oDoor) AndAlso Not CSSharedFunctions.CC_IsAllStat(oDoor) AndAlso Not CSSharedFunctions.CC_IsComplementaryProducts(oDoor) Then
                                Dim sHinging As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(oDoor, "Unit", "Hinging", True, "")
                                Dim sOperation As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(oDoor, "Unit", "Operation", True, "")

                                If sOperation = "Inswing" And ((iSide = 1 And (sHinging = "L" Or sHinging = "ASL" Or sHinging = "AL" Or sHinging = "AR")) Or (iSide = 2 And (sHinging = "R" Or sHinging = "SAR" Or sHinging = "AL" Or sHinging = "AR"))) Then
                                    Dim bIsHeavyPanel As Boolean = False
                                    Dim oTackList As WindowList = oDoor.SubUnits.GetByType(SubUnitTypes.TackType)
                                    Dim oPanel As AWindow = Nothing

                                    ' The panel next to the mull is the last tack for surface B
                                    ' and the first tack for surface A. A door with no tacks has
                                    ' no panel, is never heavy and gets no holes.
                                    If oTackList IsNot Nothing AndAlso oTackList.Count > 0 Then
                                        Select Case iSide
                                            Case 1
                                                oPanel = oTackList(oTackList.Count - 1)
                                            Case 2
                                                oPanel = oTackList(0)
                                        End Select

                                        ' A panel is heavy when wider than 35.9375 or taller than
                                        ' 96, when the door is triple glazed, or when any glass
                                        ' sub unit of the panel has a glass type containing
                                        ' "Lami".
                                        If oPanel IsNot Nothing AndAlso (oPanel.Width > 35.9375 Or oPanel.Height > 96.0F) Then
                                            bIsHeavyPanel = True
                                        End If

                                        Dim sGlassThickness As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(oDoor, "Glass", "Glass Thickness", True, "")
                                        If sGlassThickness = "Triple Glazed" Then
                                            bIsHeavyPanel = True
                                        End If

                                        For Each oGlass As AWindow In CommonConstants.FindSubUnits(oPanel, "Glass")
                                            Dim sGlassType As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(oGlass, "Glass", "Glass Type", True, "")
                                            If sGlassType.Contains("Lami") Then
                                                bIsHeavyPanel = True
                                            End If
                                        Next
                                    End If

                                    ' The door's jamb depth picks the stiffener depth a heavy
                                    ' panel needs, less 0.3125 when Flush Interior Look is Yes. A
                                    ' 2 1/8 frame uses the limits 5.9375 and 6.9375, and any other
                                    ' frame 5.5625 and 6.5625. For example, a jamb depth of 6 with
                                    ' a 2 1/8 frame needs 5.5.
                                    If bIsHeavyPanel Then
                                        Dim sFrameThickness As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(oDoor, "Unit", "Frame Thickness", True, "")
                                        Dim sDoorJambDepth As Single = sJambDepth
                                        Dim sFlushInteriorLook As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(CType(oDoor.ParentWrapping, VSAWrapping), "Casing-Jambs-Trim", "Flush Interior Look", True, "")
                                        If sFlushInteriorLook = "Yes" Then
                                            sDoorJambDepth = CSng(sDoorJambDepth - 0.3125)
                                        End If

                                        Dim bRequiresDepth45 As Boolean = False
                                        Dim bRequiresDepth55 As Boolean = False
                                        Dim bRequiresDepth65 As Boolean = False

                                        If sFrameThickness = "2 1/8""" Then
                                            Select Case sDoorJambDepth
                                                Case Is < 5.9375F
                                                    bRequiresDepth45 = True
                                                Case Is < 6.9375F
                                                    bRequiresDepth55 = True
                                                Case Else
                                                    bRequiresDepth65 = True
                                            End Select
                                        Else
                                            Select Case sDoorJambDepth
                                                Case Is < 5.5625F
                                                    bRequiresDepth45 = True
                                                Case Is < 6.5625F
                                                    bRequiresDepth55 = True
                                                Case Else
                                                    bRequiresDepth65 = True
                                            End Select
                                        End If

                                        ' And binds tighter than Or, so this reads as three depth
                                        ' pairs. Holes are placed only when the selected mull
                                        ' depth equals the depth the panel needs. A mismatch adds
                                        ' no holes and no review note.
                                        If bRequiresDepth45 And oDetails_Variables.sMullDepth = 4.5 Or bRequiresDepth55 And oDetails_Variables.sMullDepth = 5.5 Or bRequiresDepth65 And oDetails_Variables.sMullDepth = 6.5 Then
                                            ' The heavy panel flags on the variables object record
                                            ' whether the door frame was 2 1/8 or any other
                                            ' thickness.
                                            If sFrameThickness = "2 1/8""" Then
                                                oDetails_Variables.bIsSteelForHeavyPanel218 = True
                                            Else
                                                oDetails_Variables.bIsSteelForHeavyPanel134 = True
                                            End If

                                            ' Hinge distances are measured down from the panel top
                                            ' and chosen by panel height. A panel under 72 or over
                                            ' 144 gets no distances and marks the hinge holes TBD.
                                            ' For example, an 80 tall panel falls under 84.125 and
                                            ' gets 5.5, 36.5 and 67.5.
                                            If oPanel IsNot Nothing Then
                                                Dim sHingeLocations As New List(Of Single)
                                                Dim sPanelTop As Single = oPanel.EndY

                                                Select Case oPanel.Height
                                                    Case Is < 72.0F
                                                        bHingeHolesTBD = True
                                                    Case Is < 78.125F
                                                        sHingeLocations.Add(5.5F)
                                                        sHingeLocations.Add(33.5F)
                                                        sHingeLocations.Add(61.5F)
                                                    Case Is < 84.125F
                                                        sHingeLocations.Add(5.5F)
                                                        sHingeLocations.Add(36.5F)
                                                        sHingeLocations.Add(67.5F)
                                                    Case Is < 90.125F
                                                        sHingeLocations.Add(5.5F)
                                                        sHingeLocations.Add(39.5F)
                                                        sHingeLocations.Add(73.5F)
                                                    Case Is < 96.125F
                                                        sHingeLocations.Add(5.5F)
                                                        sHingeLocations.Add(30.5F)
                                                        sHingeLocations.Add(55.5F)
                                                        sHingeLocations.Add(80.5F)
                                                    Case Is < 102.125F
                                                        sHingeLocations.Add(5.5F)
                                                        sHingeLocations.Add(32.5F)
                                                        sHingeLocations.Add(59.5F)
                                                        sHingeLocations.Add(86.5F)
                                                    Case Is < 108.125F
                                                        sHingeLocations.Add(5.5F)
                                                        sHingeLocations.Add(34.5F)
                                                        sHingeLocations.Add(63.5F)
                                                        sHingeLocations.Add(92.5F)
                                                    Case Is < 114.125F
                                                        sHingeLocations.Add(5.5F)
                                                        sHingeLocations.Add(28.5F)
                                                        sHingeLocations.Add(51.5F)
                                                        sHingeLocations.Add(74.5F)
                                                        sHingeLocations.Add(97.5F)
                                                    Case Is < 120.125F
                                                        sHingeLocations.Add(5.5F)
                                                        sHingeLocations.Add(30.0F)
                                                        sHingeLocations.Add(54.5F)
                                                        sHingeLocations.Add(79.0F)
                                                        sHingeLocations.Add(103.5F)
                                                    Case Is < 126.125F
                                                        sHingeLocations.Add(5.5F)
                                                        sHingeLocations.Add(31.5F)
                                                        sHingeLocations.Add(57.5F)
                                                        sHingeLocations.Add(83.5F)
                                                        sHingeLocations.Add(109.5F)
                                                    Case Is < 132.125F
                                                        sHingeLocations.Add(5.5F)
                                                        sHingeLocations.Add(33.0F)
                                                        sHingeLocations.Add(60.5F)
                                                        sHingeLocations.Add(88.0F)
                                                        sHingeLocations.Add(115.5F)
                                                    Case Is < 138.125F
                                                        sHingeLocations.Add(5.5F)
                                                        sHingeLocations.Add(34.5F)
                                                        sHingeLocations.Add(63.5F)
                                                        sHingeLocations.Add(92.5F)
                                                        sHingeLocations.Add(121.5F)
                                                    Case Is <= 144.0F
                                                        sHingeLocations.Add(5.5F)
                                                        sHingeLocations.Add(36.0F)
                                                        sHingeLocations.Add(66.5F)
                                                        sHingeLocations.Add(97.0F)
                                                        sHingeLocations.Add(127.5F)
                                                    Case Else
                                                        bHingeHolesTBD = True
                                                End Select

                                                If sHingeLocations.Count > 0 Then
                                                    ' Each hinge type gives hole columns keyed by X, and
                                                    ' each column holds the hole offsets below the hinge
                                                    ' location. X is the mull depth minus the hinge
                                                    ' backset plus a column offset. An unlisted hinge
                                                    ' type adds no holes and marks TBD.
                                                    Dim sHingeType As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(oDoor, "Hardware-Accessories", "Hinge Type", True, "")
                                                    Dim dHingeHoles As New Dictionary(Of Single, Single())
                                                    Dim sHingeOffsetX As Single = 0.0F
                                                    Dim sHingeBackset As Single = 0.0F
                                                    Dim sHingeOffsetY As Single = 0.0F

                                                    Select Case sHingeType
                                                        Case "Adjustable Hinges"
                                                            sHingeBackset = 1.319F
                                                            sHingeOffsetY = 0.0015F
                                                            ' Adjustable hinges also shift every hole offset by
                                                            ' sHingeOffsetY. sHingeOffsetX stays 0 for every
                                                            ' type.
                                                            dHingeHoles.Add(CSng(oDetails_Variables.sMullDepth + sHingeOffsetX - sHingeBackset + 0.433), {CSng(0.3937 + sHingeOffsetY), CSng(3.2283 + sHingeOffsetY)})
                                                            dHingeHoles.Add(CSng(oDetails_Variables.sMullDepth + sHingeOffsetX - sHingeBackset + 0.965), {CSng(1.208 + sHingeOffsetY), CSng(2.3813 + sHingeOffsetY)})

                                                        ' For 4 x 4 residential hinges, the two columns swap
                                                        ' their hole offsets between side 1 and side 2.
                                                        Case "4"" x 4"" Residential Grade"
                                                            sHingeBackset = 1.299F
                                                            Select Case iSide
                                                                Case 1
                                                                    dHingeHoles.Add(CSng(oDetails_Variables.sMullDepth + sHingeOffsetX - sHingeBackset + 0.375), {0.5F, 2.5F})
                                                                    dHingeHoles.Add(CSng(oDetails_Variables.sMullDepth + sHingeOffsetX - sHingeBackset + 0.75), {1.5F, 3.5F})
                                                                Case 2
                                                                    dHingeHoles.Add(CSng(oDetails_Variables.sMullDepth + sHingeOffsetX - sHingeBackset + 0.375), {1.5F, 3.5F})
                                                                    dHingeHoles.Add(CSng(oDetails_Variables.sMullDepth + sHingeOffsetX - sHingeBackset + 0.75), {0.5F, 2.5F})
                                                            End Select

                                                        Case "4"" x 4"" Square Corner Construction", "4"" x 4"" Ball Bearing Square Corner Commercial Grd"
                                                            sHingeBackset = 1.299F
                                                            ' For example, a 4.5 deep mull gives columns at 4.5
                                                            ' - 1.299 + 0.375 = 3.576 and 4.5 - 1.299 + 0.75 =
                                                            ' 3.951.
                                                            dHingeHoles.Add(CSng(oDetails_Variables.sMullDepth + sHingeOffsetX - sHingeBackset + 0.375), {1.516F, 2.484F})
                                                            dHingeHoles.Add(CSng(oDetails_Variables.sMullDepth + sHingeOffsetX - sHingeBackset + 0.75), {0.512F, 3.488F})

                                                        Case "4-1/2"" x 4-1/2"" Ball Bearing", "4-1/2"" x 4-1/2"" Square Corner Construction"
                                                            sHingeBackset = 1.299F
                                                            dHingeHoles.Add(CSng(oDetails_Variables.sMullDepth + sHingeOffsetX - sHingeBackset + 0.375), {1.633F, 2.867F})
                                                            dHingeHoles.Add(oDetails_Variables.sMullDepth + sHingeOffsetX - sHingeBackset + 1.0F, {0.508F, 3.992F})

                                                        Case Else
                                                            bHingeHolesTBD = True
                                                    End Select

                                                    ' Each hole's Y is the panel top minus the hinge
                                                    ' distance minus the hole offset. For example, panel
                                                    ' top 80, distance 5.5 and offset 1.516 give 72.984.
                                                    ' A Y already listed in that column, or outside the
                                                    ' steel's start and end, is dropped.
                                                    If dHingeHoles.Count > 0 Then
                                                        For Each sHingeLocation As Single In sHingeLocations
                                                            For Each vHingeHole As KeyValuePair(Of Single, Single()) In dHingeHoles
                                                                Dim sXLocation As Single = vHingeHole.Key
                                                                ' Columns are shared across doors, sides and hinges,
                                                                ' so two doors with the same hinge type and mull
                                                                ' depth write into the same X key.
                                                                If Not d_HingePatternLocations.ContainsKey(sXLocation) Then
                                                                    d_HingePatternLocations.Add(sXLocation, New List(Of Single))
                                                                End If
                                                                For Each sHoleOffset As Single In vHingeHole.Value
                                                                    Dim sYLocation As Single = sPanelTop - sHingeLocation - sHoleOffset
                                                                    If Not d_HingePatternLocations(sXLocation).Contains(sYLocation) AndAlso sYLocation >= oDetails_Variables.sMullStart AndAlso sYLocation <= oDetails_Variables.sMullEnd Then
                                                                        d_HingePatternLocations(sXLocation).Add(sYLocation)
                                                                    End If
                                                                Next
                                                            Next
                                                        Next
                                                    End If
                                                End If
                                            End If
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
            End Select
        End If

        ' Sorting each column keeps its Y list ascending, since holes from both sides and several
        ' doors were appended in scan order.
        For Each vKeyPair As KeyValuePair(Of Single, List(Of Single)) In d_HingePatternLocations
            vKeyPair.Value.Sort()
        Next

#End Region 'Hinge Screw Locations

#Region " Mull Screw Locations "

        ' Mull screws are laid out inside each overlap range. They stay 3 from each range end,
        ' need at least 5 between the first and last screw before both are used, and are spaced
        ' about 12 apart.
        Dim d_MullScrewPatternLocations As New SortedDictionary(Of Single, List(Of Single))
        Dim sMullScrewEdgeDistance As Single = 3.0F
        Dim sMullScrewMinimumSpan As Single = 5.0F
        Dim sMullScrewSpacing As Single = 12.0F

        If oEndCoords_Overlap.Count > 0 Then
            Dim sMullScrewYLocations As New List(Of Single)
            For Each vEnd As Single() In oEndCoords_Overlap
                Dim sSpan As Single = vEnd(1) - vEnd(0)
                ' A range of at least 11 gets a screw at each end plus floor(gap / 12) evenly
                ' spaced between. For example, 0 to 40 gives first 3 and last 37, then floor(34 /
                ' 12) = 2 interior screws at 14.333 and 25.667, four in all.
                If sSpan >= sMullScrewEdgeDistance * 2.0F + sMullScrewMinimumSpan Then
                    Dim sFirst As Single = vEnd(0) + sMullScrewEdgeDistance
                    Dim sLast As Single = vEnd(1) - sMullScrewEdgeDistance
                    sMullScrewYLocations.Add(sFirst)
                    sQuantity = CSng(Math.Floor((sLast - sFirst) / sMullScrewSpacing))
                    ' The interior screws divide the gap into quantity + 1 equal steps, so the
                    ' spacing can exceed 12 slightly. In the example each step is 34 / 3 ≈ 11.333.
                    For iScrew As Integer = 1 To CInt(sQuantity)
                        sMullScrewYLocations.Add(sFirst + (sLast - sFirst) / (sQuantity + 1.0F) * iScrew)
                    Next
                    sMullScrewYLocations.Add(sLast)
                ElseIf sSpan >= sMullScrewEdgeDistance * 2.0F Then
                    sMullScrewYLocations.Add(vEnd(0) + (vEnd(1) - vEnd(0)) / 2.0F)
                End If
            Next

            ' Each Y is grouped under the X position the detail helper returns for mull screws, so
            ' screws can fall in more than one column.
            sMullScrewYLocations.Sort()
            For Each sYLocation As Single In sMullScrewYLocations
                Dim sXLocation As Single = WoodMullComponentGeoBom_CreateSteelMullParts_GetDetailXLocation(oDetails_Variables, sYLocation, "Mull")
                If Not d_MullScrewPatternLocations.ContainsKey(sXLocation) Then
                    d_MullScrewPatternLocations.Add(sXLocation, New List(Of Single))
                End If
                d_MullScrewPatternLocations(sXLocation).Add(sYLocation)
            Next
        End If

        For Each vKeyPair As KeyValuePair(Of Single, List(Of Single)) In d_MullScrewPatternLocations
            vKeyPair.Value.Sort()
        Next

#End Region 'Mull Screw Locations

#Region " Tack Screw Locations "

        ' Tack screws are placed along the overlap ranges. Each stays at least 1 away from every
        ' mull screw and at least 3 inside a range edge, and the search starts 5 in from the
        ' overall overlap ends.
        Dim d_TackScrewPatternLocations As New SortedDictionary(Of Single, List(Of Single))

        If oEndCoords_Overlap.Count > 0 Then
            ' All mull screw Y positions are flattened into one list for the clearance tests. They
            ' are still absolute here, so this section must run after the mull screw layout and
            ' before standardization.
            Dim sMullScrewLocations As New List(Of Single)
            For Each vPair As KeyValuePair(Of Single, List(Of Single)) In d_MullScrewPatternLocations
                For iIndex As Integer = 0 To vPair.Value.Count - 1
                    sMullScrewLocations.Add(vPair.Value(iIndex))
                Next
            Next

            Dim sTackScrewLocations As New List(Of Single)
            sQuantity = 0.0F
            ' The tack screw target comes from the first overlap range's start to the last range's
            ' end, in list order. A span up to 36 gives 2, up to 120 gives 3, and anything longer
            ' gives 4. For example, an overlap of 0 to 60 targets 3.
            Dim sOverlapLength As Single = oEndCoords_Overlap(oEndCoords_Overlap.Count - 1)(1) - oEndCoords_Overlap(0)(0)
            If Not CommonConstants.SinglesAreEqual(sOverlapLength, 0.0F) And sOverlapLength > 0.0F Then
                Select Case sOverlapLength
                    Case Is <= 36.0F
                        sQuantity = 2.0F
                    Case Is <= 120.0F
                        sQuantity = 3.0F
                    Case Else
                        sQuantity = 4.0F
                End Select
            End If

            ' The first screw walks forward from 5 inside the overlap start. It stops at the first
            ' spot that is inside some range by the edge distance and clear of mull screws.
            If sQuantity >= 2.0F AndAlso oEndCoords_Overlap.Count > 0 Then
                Dim sEndDistance As Single = 5.0F
                Dim sEdgeDistance As Single = 3.0F
                Dim sClearance As Single = 1.0F
                Dim sOffset As Single = 0.0F
                Dim sFirstLocation As Single = oEndCoords_Overlap(0)(0) + sEndDistance
                Dim sLastLocation As Single = oEndCoords_Overlap(oEndCoords_Overlap.Count - 1)(1) - sEndDistance
                Dim sLocation As Single = 0.0F
                sLocation = sFirstLocation
                Dim bDone As Boolean = False
                Dim sPreviousLocation As Single
                Dim bInRange As Boolean
                Dim bClear As Boolean

                'First tack screw from the start
                Do While Not bDone
                    sPreviousLocation = sLocation

                    bInRange = False
                    For Each vRange As Single() In oEndCoords_Overlap
                        If sLocation >= vRange(0) + sEdgeDistance AndAlso sLocation <= vRange(1) - sEdgeDistance Then
                            bInRange = True
                            Exit For
                        End If
                    Next

                    bClear = True
                    For Each sMullScrew As Single In sMullScrewLocations
                        If sLocation > sMullScrew - sClearance AndAlso sLocation < sMullScrew + sClearance Then
                            bClear = False
                            Exit For
                        End If
                    Next

                    ' The walk ends without a screw once it passes the last allowed location.
                    If sLocation > sLastLocation Then
                        bDone = True
                    ElseIf bInRange And bClear Then
                        sTackScrewLocations.Add(sLocation)
                        bDone = True
                    ElseIf Not bInRange Then
                        For iRange As Integer = 0 To oEndCoords_Overlap.Count - 1
                            Dim vNextRange As Single() = oEndCoords_Overlap(iRange)
                            If sLocation <= vNextRange(0) + sEdgeDistance AndAlso vNextRange(1) - vNextRange(0) >= sEdgeDistance * 2.0F Then
                                sLocation = vNextRange(0) + sEdgeDistance
                                Exit For
                            End If
                        Next
                    ElseIf Not bClear Then
                        For iScrew As Integer = 0 To sMullScrewLocations.Count - 1
                            Dim sMullScrew As Single = sMullScrewLocations(iScrew)
                            If sLocation > sMullScrew - sClearance AndAlso sLocation < sMullScrew + sClearance Then
                                sLocation = sMullScrew + sClearance
                                Exit For
                            End If
                        Next
                    End If

                    ' A step that fails to move the location cannot make progress, so the search
                    ' stops there, with or without a screw.
                    If sLocation = sPreviousLocation Then
                        bDone = True
                    End If
                Loop

                ' A second screw is only sought when the first was placed. It walks backward from
                ' 5 inside the overlap end with mirrored rules, and gives up once it comes within
                ' 1 of the first screw. For 0 to 60 with mull screws at 3, 13.8, 24.6, 35.4, 46.2
                ' and 57, the first screw lands at 5 and the last at 55.
                If sTackScrewLocations.Count = 1 Then
                    'Last tack screw from the end
                    sLocation = sLastLocation
                    bDone = False
                    Do While Not bDone
                        sPreviousLocation = sLocation

                        bInRange = False
                        For Each vRange As Single() In oEndCoords_Overlap
                            If sLocation >= vRange(0) + sEdgeDistance AndAlso sLocation <= vRange(1) - sEdgeDistance Then
                                bInRange = True
                                Exit For
                            End If
                        Next

                        bClear = True
                        For Each sMullScrew As Single In sMullScrewLocations
                            If sLocation > sMullScrew - sClearance AndAlso sLocation < sMullScrew + sClearance Then
                                bClear = False
                                Exit For
                            End If
                        Next

                        If sLocation < sTackScrewLocations(0) + sClearance Then
                            bDone = True
                        ElseIf bInRange And bClear Then
                            sTackScrewLocations.Add(sLocation)
                            bDone = True
                        ElseIf Not bInRange Then
                            ' Out of range while walking backward: jump to 3 inside the end of the
                            ' last range, in list order, whose end minus 3 is at or before the
                            ' current spot and which is at least 6 long.
                            For iRange As Integer = oEndCoords_Overlap.Count - 1 To 0 Step -1
                                Dim vPrevRange As Single() = oEndCoords_Overlap(iRange)
                                If sLocation >= vPrevRange(1) - sEdgeDistance AndAlso vPrevRange(1) - vPrevRange(0) >= sEdgeDistance * 2.0F Then
                                    sLocation = vPrevRange(1) - sEdgeDistance
                                    Exit For
                                End If
                            Next
                        ElseIf Not bClear Then
                            ' Too close to a mull screw while walking backward: jump to 1 before
                            ' that screw.
                            For iScrew As Integer = sMullScrewLocations.Count - 1 To 0 Step -1
                                Dim sMullScrew As Single = sMullScrewLocations(iScrew)
                                If sLocation > sMullScrew - sClearance AndAlso sLocation < sMullScrew + sClearance Then
                                    sLocation = sMullScrew - sClearance
                                    Exit For
                                End If
                            Next
                        End If

                        If sLocation = sPreviousLocation Then
                            bDone = True
                        End If
                    Loop

                    ' Middle screws are added only when both end screws were placed and the target
                    ' is above 2. The midpoint and the two third points are measured between the
                    ' two end screws, not between the overlap ends.
                    If sQuantity > 2.0F AndAlso sTackScrewLocations.Count = 2 Then
                        Dim sMidLocation As Single = sTackScrewLocations(0) + (sTackScrewLocations(1) - sTackScrewLocations(0)) / 2.0F
                        Dim sThirdLocation1 As Single = sTackScrewLocations(0) + (sTackScrewLocations(1) - sTackScrewLocations(0)) / 3.0F
                        Dim sThirdLocation2 As Single = sTackScrewLocations(0) + (sTackScrewLocations(1) - sTackScrewLocations(0)) / 3.0F * 2.0F

                        ' For a target of 3 the midpoint is used as is if it lies inside a range
                        ' and is clear of mull and tack screws. In the 0 to 60 example, the
                        ' midpoint 30 is accepted, giving 5, 30 and 55.
                        If sQuantity = 3.0F Then
                            Dim bMidInRange As Boolean = False
                            For Each vRange As Single() In oEndCoords_Overlap
                                If sMidLocation >= vRange(0) + sEdgeDistance AndAlso sMidLocation <= vRange(1) - sEdgeDistance Then
                                    bMidInRange = True
                                    Exit For
                                End If
                            Next

                            Dim bMidClearOfMullScrews As Boolean = True
                            For Each sMullScrew As Single In sMullScrewLocations
                                If sMidLocation > sMullScrew - sClearance AndAlso sMidLocation < sMullScrew + sClearance Then
                                    bMidClearOfMullScrews = False
                                    Exit For
                                End If
                            Next

                            Dim bMidClearOfTackScrews As Boolean = True
                            For Each sTackScrew As Single In sTackScrewLocations
                                If sMidLocation > sTackScrew - sClearance AndAlso sMidLocation < sTackScrew + sClearance Then
                                    bMidClearOfTackScrews = False
                                    Exit For
                                End If
                            Next

                            If bMidInRange And bMidClearOfMullScrews And bMidClearOfTackScrews Then
                                ' The midpoint goes between the two end screws, keeping the list
                                ' in order.
                                sTackScrewLocations.Insert(1, sMidLocation)
                            End If
                        End If

                        ' The third-point search runs whenever only two screws exist. That covers
                        ' a target of 4, and also a target of 3 whose midpoint failed, where it
                        ' can add two screws.
                        If sTackScrewLocations.Count = 2 Then
                            For iThird As Integer = 1 To 2
                                Dim sTargetLocation As Single = sThirdLocation1
                                If iThird = 2 Then
                                    sTargetLocation = sThirdLocation2
                                End If

                                Dim sCandidates As New List(Of Single)

                                ' Each third point is searched downward first, then upward. Each
                                ' walk stays between the nearby end screw and the midpoint, and a
                                ' hit at the exact target skips the upward walk.
                                For iDirection As Integer = 1 To 2
                                    sLocation = sTargetLocation
                                    bDone = False
                                    Do While Not bDone
                                        sPreviousLocation = sLocation

                                        bInRange = False
                                        For Each vRange As Single() In oEndCoords_Overlap
                                            If sLocation >= vRange(0) + sEdgeDistance AndAlso sLocation <= vRange(1) - sEdgeDistance Then
                                                bInRange = True
                                                Exit For
                                            End If
                                        Next

                                        bClear = True
                                        For Each sMullScrew As Single In sMullScrewLocations
                                            If sLocation > sMullScrew - sClearance AndAlso sLocation < sMullScrew + sClearance Then
                                                bClear = False
                                                Exit For
                                            End If
                                        Next

                                        ' Bounds: the first third must lie from the first screw
                                        ' plus 1 up to the midpoint, and the second third from the
                                        ' midpoint plus 1 up to the last screw minus 1. A step
                                        ' outside them ends that walk without a candidate.
                                        If (iThird = 1 AndAlso (sLocation < sTackScrewLocations(0) + sClearance Or sLocation > sMidLocation)) OrElse
                                           (iThird = 2 AndAlso (sLocation > sTackScrewLocations(sTackScrewLocations.Count - 1) - sClearance Or sLocation < sMidLocation + sClearance)) Then
                                            bDone = True
                                        ElseIf bInRange And bClear Then
                                            sCandidates.Add(sLocation)
                                            bDone = True
                                            ' Exit For here leaves the direction loop, since a Do
                                            ' loop doesn't count for Exit For.
                                            If sLocation = sTargetLocation Then
                                                Exit For
                                            End If
                                        ElseIf Not bInRange Then
                                            ' Out of range: the downward walk jumps back to 3
                                            ' inside the end of a range, and the upward walk
                                            ' forward to 3 inside the start of one, using the same
                                            ' tests as the end screw searches.
                                            If iDirection = 1 Then
                                                For iRange As Integer = oEndCoords_Overlap.Count - 1 To 0 Step -1
                                                    Dim vPrevRange As Single() = oEndCoords_Overlap(iRange)
                                                    If sLocation >= vPrevRange(1) - sEdgeDistance AndAlso vPrevRange(1) - vPrevRange(0) >= sEdgeDistance * 2.0F Then
                                                        sLocation = vPrevRange(1) - sEdgeDistance
                                                        Exit For
                                                    End If
                                                Next
                                            Else
                                                For iRange As Integer = 0 To oEndCoords_Overlap.Count - 1
                                                    Dim vNextRange As Single() = oEndCoords_Overlap(iRange)
                                                    If sLocation <= vNextRange(0) + sEdgeDistance AndAlso vNextRange(1) - vNextRange(0) >= sEdgeDistance * 2.0F Then
                                                        sLocation = vNextRange(0) + sEdgeDistance
                                                        Exit For
                                                    End If
                                                Next
                                            End If
                                        ElseIf Not bClear Then
                                            ' Near a mull screw: downward moves to 1 before it and
                                            ' upward to 1 past it.
                                            If iDirection = 1 Then
                                                For iScrew As Integer = sMullScrewLocations.Count - 1 To 0 Step -1
                                                    Dim sMullScrew As Single = sMullScrewLocations(iScrew)
                                                    If sLocation > sMullScrew - sClearance AndAlso sLocation < sMullScrew + sClearance Then
                                                        sLocation = sMullScrew - sClearance
                                                        Exit For
                                                    End If
                                                Next
                                            Else
                                                For iScrew As Integer = 0 To sMullScrewLocations.Count - 1
                                                    Dim sMullScrew As Single = sMullScrewLocations(iScrew)
                                                    If sLocation > sMullScrew - sClearance AndAlso sLocation < sMullScrew + sClearance Then
                                                        sLocation = sMullScrew + sClearance
                                                        Exit For
                                                    End If
                                                Next
                                            End If
                                        End If

                                        If sLocation = sPreviousLocation Then
                                            bDone = True
                                        End If
                                    Loop
                                Next

                                ' The candidate nearer the target is inserted just before the last
                                ' screw. On a tie the upward candidate wins, and with no candidate
                                ' nothing is added.
                                Select Case sCandidates.Count
                                    Case 1
                                        sTackScrewLocations.Insert(sTackScrewLocations.Count - 1, sCandidates(0))
                                    Case 2
                                        If Math.Abs(sTargetLocation - sCandidates(0)) < Math.Abs(sTargetLocation - sCandidates(1)) Then
                                            sTackScrewLocations.Insert(sTackScrewLocations.Count - 1, sCandidates(0))
                                        Else
                                            sTackScrewLocations.Insert(sTackScrewLocations.Count - 1, sCandidates(1))
                                        End If
                                End Select
                            Next
                        End If
                    End If
                End If
            End If

            ' After sorting, each tack screw is grouped under the X position the helper returns
            ' for tack screws.
            sTackScrewLocations.Sort()
            For Each sYLocation As Single In sTackScrewLocations
                Dim sXLocation As Single = 0.0F
                sXLocation = WoodMullComponentGeoBom_CreateSteelMullParts_GetDetailXLocation(oDetails_Variables, sYLocation, "Tack")
                If Not d_TackScrewPatternLocations.ContainsKey(sXLocation) Then
                    d_TackScrewPatternLocations.Add(sXLocation, New List(Of Single))
                End If
                d_TackScrewPatternLocations(sXLocation).Add(sYLocation)
            Next
        End If

        For Each vKeyPair As KeyValuePair(Of Single, List(Of Single)) In d_TackScrewPatternLocations
            vKeyPair.Value.Sort()
        Next

#End Region 'Tack Screw Locations

#Region " Set Knee Wall Screw Locations "

        Dim d_KneewallSurfaceAPatternLocations As New SortedDictionary(Of Single, List(Of Single))
        Dim d_KneewallSurfaceBPatternLocations As New SortedDictionary(Of Single, List(Of Single))

        ' Knee wall holes are only placed on mull-type knee wall mulls, and only along an end
        ' extension longer than 12.
        If oDetails_Variables.bIsKneeWall AndAlso oMull.MullType = MullTypes.Mull Then
            Dim iSpacing As Single = 12.0F
            Dim iHoleDistance As Single = 3.0F
            Dim iSidePushAmount As Single = 1.0F
            Dim iHoleDistance_Extended As Single = oDetails_Variables.sMullDepth - iSidePushAmount

            ' The extension length is the add-on plus the offset. For example, 20 + (-0.03125) =
            ' 19.96875 gives floor(19.96875 / 3) - 1 = 5 holes, 3 apart, at 3, 6, 9, 12 and 15
            ' from the steel's start.
            Dim iExtendAmount1 As Single = oDetails_Variables.sMullStartAddOn + oDetails_Variables.sMullStartOffset
            If iExtendAmount1 > iSpacing Then
                Dim iTotalSpaces As Integer = CInt(Math.Floor(iExtendAmount1 / iHoleDistance) - 1)
                Dim iKWSwOffset As Single = 0.0F
                For i As Integer = 1 To iTotalSpaces

                    iKWSwOffset += iHoleDistance

                    ' Holes alternate across the depth, starting at X = 1, then X = depth - 1 (3.5
                    ' on a 4.5 deep mull). They go on surface A when the knee wall is on surface B
                    ' at that end, otherwise on surface B when it is on surface A. With neither,
                    ' nothing is added and the end keeps its anchor.
                    If i Mod 2 <> 0 Then
                        If oDetails_Variables.bKneeWallOnSurfaceB_End1 Then
                            If Not d_KneewallSurfaceAPatternLocations.ContainsKey(iSidePushAmount) Then d_KneewallSurfaceAPatternLocations.Add(iSidePushAmount, New List(Of Single))
                            d_KneewallSurfaceAPatternLocations(iSidePushAmount).Add(oDetails_Variables.sMullStart + iKWSwOffset)

                            ' Setting this flag drops the End 1 anchor slot detail and the strip
                            ' anchor or anchor clip at that end.
                            oDetails_Variables.bKneeWall_End1_HolesApplied = True

                        ElseIf oDetails_Variables.bKneeWallOnSurfaceA_End1 Then
                            If Not d_KneewallSurfaceBPatternLocations.ContainsKey(iSidePushAmount) Then d_KneewallSurfaceBPatternLocations.Add(iSidePushAmount, New List(Of Single))
                            d_KneewallSurfaceBPatternLocations(iSidePushAmount).Add(oDetails_Variables.sMullStart + iKWSwOffset)

                            oDetails_Variables.bKneeWall_End1_HolesApplied = True
                        End If

                    Else
                        If oDetails_Variables.bKneeWallOnSurfaceB_End1 Then
                            If Not d_KneewallSurfaceAPatternLocations.ContainsKey(iHoleDistance_Extended) Then d_KneewallSurfaceAPatternLocations.Add(iHoleDistance_Extended, New List(Of Single))
                            d_KneewallSurfaceAPatternLocations(iHoleDistance_Extended).Add(oDetails_Variables.sMullStart + iKWSwOffset)

                            oDetails_Variables.bKneeWall_End1_HolesApplied = True

                        ElseIf oDetails_Variables.bKneeWallOnSurfaceA_End1 Then
                            If Not d_KneewallSurfaceBPatternLocations.ContainsKey(iHoleDistance_Extended) Then d_KneewallSurfaceBPatternLocations.Add(iHoleDistance_Extended, New List(Of Single))
                            d_KneewallSurfaceBPatternLocations(iHoleDistance_Extended).Add(oDetails_Variables.sMullStart + iKWSwOffset)

                            oDetails_Variables.bKneeWall_End1_HolesApplied = True
                        End If
                    End If

                Next
            End If

            ' End 2 holes count back from the steel's end. The span uses the end add-on, which may
            ' include the amount the top trim folded into it, plus the end offset.
            Dim iExtendAmount2 As Single = oDetails_Variables.sMullEndAddOn + oDetails_Variables.sMullEndOffset
            If iExtendAmount2 > iSpacing Then
                Dim iTotalSpaces As Integer = CInt(Math.Floor(iExtendAmount2 / iHoleDistance) - 1)
                Dim iKWSwOffset As Single = 0.0F
                For i As Integer = 1 To iTotalSpaces
                    iKWSwOffset += iHoleDistance

                    If i Mod 2 <> 0 Then
                        If oDetails_Variables.bKneeWallOnSurfaceB_End2 Then
                            If Not d_KneewallSurfaceAPatternLocations.ContainsKey(iSidePushAmount) Then d_KneewallSurfaceAPatternLocations.Add(iSidePushAmount, New List(Of Single))
                            ' Positions are measured back from sMullEnd, so after standardization
                            ' they sit near the steel's full length.
                            d_KneewallSurfaceAPatternLocations(iSidePushAmount).Add(oDetails_Variables.sMullEnd - iKWSwOffset)

                            oDetails_Variables.bKneeWall_End2_HolesApplied = True

                        ElseIf oDetails_Variables.bKneeWallOnSurfaceA_End2 Then
                            If Not d_KneewallSurfaceBPatternLocations.ContainsKey(iSidePushAmount) Then d_KneewallSurfaceBPatternLocations.Add(iSidePushAmount, New List(Of Single))
                            d_KneewallSurfaceBPatternLocations(iSidePushAmount).Add(oDetails_Variables.sMullEnd - iKWSwOffset)

                            oDetails_Variables.bKneeWall_End2_HolesApplied = True
                        End If

                    Else
                        If oDetails_Variables.bKneeWallOnSurfaceB_End2 Then
                            If Not d_KneewallSurfaceAPatternLocations.ContainsKey(iHoleDistance_Extended) Then d_KneewallSurfaceAPatternLocations.Add(iHoleDistance_Extended, New List(Of Single))
                            d_KneewallSurfaceAPatternLocations(iHoleDistance_Extended).Add(oDetails_Variables.sMullEnd - iKWSwOffset)

                            oDetails_Variables.bKneeWall_End2_HolesApplied = True

                        ElseIf oDetails_Variables.bKneeWallOnSurfaceA_End2 Then
                            If Not d_KneewallSurfaceBPatternLocations.ContainsKey(iHoleDistance_Extended) Then d_KneewallSurfaceBPatternLocations.Add(iHoleDistance_Extended, New List(Of Single))
                            d_KneewallSurfaceBPatternLocations(iHoleDistance_Extended).Add(oDetails_Variables.sMullEnd - iKWSwOffset)

                            oDetails_Variables.bKneeWall_End2_HolesApplied = True
                        End If
                    End If

                Next
            End If
        End If

        ' Sorting puts each column's Y list in ascending order, since End 2 holes were added
        ' counting downward.
        For Each vKeyPair As KeyValuePair(Of Single, List(Of Single)) In d_KneewallSurfaceAPatternLocations
            vKeyPair.Value.Sort()
        Next

        For Each vKeyPair As KeyValuePair(Of Single, List(Of Single)) In d_KneewallSurfaceBPatternLocations
            vKeyPair.Value.Sort()
        Next

#End Region 'Set Knee Wall Screw Locations

#Region " Standardize - Steel Mull Pattern Locations "

        'Standardize all locations to be relative to start of mull
        For i As Integer = 0 To oConnectedSteelInfo.s3WayPinLocations_CSSurfaceA.Count - 1
            ' Every location list is shifted in place to be relative to the steel's start, so Y 0
            ' is End 1. For example, with a start of 10.03125 an absolute mull screw at 33 becomes
            ' 22.96875. This rewrites the lists held by oConnectedSteelInfo.
            oConnectedSteelInfo.s3WayPinLocations_CSSurfaceA(i) = oConnectedSteelInfo.s3WayPinLocations_CSSurfaceA(i) - oDetails_Variables.sMullStart
        Next

        For i As Integer = 0 To oConnectedSteelInfo.s3WayPinLocations_CSSurfaceB.Count - 1
            oConnectedSteelInfo.s3WayPinLocations_CSSurfaceB(i) = oConnectedSteelInfo.s3WayPinLocations_CSSurfaceB(i) - oDetails_Variables.sMullStart
        Next

        ' 4-way pin locations are shifted the same way; the pin counts used for hardware are not
        ' affected.
        For i As Integer = 0 To oConnectedSteelInfo.s4WayPinLocations.Count - 1
            oConnectedSteelInfo.s4WayPinLocations(i) = oConnectedSteelInfo.s4WayPinLocations(i) - oDetails_Variables.sMullStart
        Next

        For Each vPair As KeyValuePair(Of Single, List(Of Single)) In d_HingePatternLocations
            For i As Integer = 0 To vPair.Value.Count - 1
                ' Hinge Y values were range-checked against the absolute start and end earlier, so
                ' this shift must stay after those checks.
                vPair.Value(i) = vPair.Value(i) - oDetails_Variables.sMullStart
            Next
        Next

        For Each vPair As KeyValuePair(Of Single, List(Of Single)) In d_MullScrewPatternLocations
            For i As Integer = 0 To vPair.Value.Count - 1
                vPair.Value(i) = vPair.Value(i) - oDetails_Variables.sMullStart
            Next
        Next

        For Each vPair As KeyValuePair(Of Single, List(Of Single)) In d_TackScrewPatternLocations
            For i As Integer = 0 To vPair.Value.Count - 1
                vPair.Value(i) = vPair.Value(i) - oDetails_Variables.sMullStart
            Next
        Next

        For Each vPair As KeyValuePair(Of Single, List(Of Single)) In d_KneewallSurfaceAPatternLocations
            For i As Integer = 0 To vPair.Value.Count - 1
                vPair.Value(i) = vPair.Value(i) - oDetails_Variables.sMullStart
            Next
        Next

        For Each vPair As KeyValuePair(Of Single, List(Of Single)) In d_KneewallSurfaceBPatternLocations
            For i As Integer = 0 To vPair.Value.Count - 1
                vPair.Value(i) = vPair.Value(i) - oDetails_Variables.sMullStart
            Next
        Next

#End Region 'Standardize - Steel Mull Pattern Locations

#Region " Set Boolean Flags - Set Anchor Types "

        ' End anchors cover both ends. A mull-type mull gets a strip anchor at each end that
        ' neither ends within another mull nor received knee wall holes. A head jamb gets an
        ' anchor clip there instead, the VistaLuxe kind when any true VistaLuxe window touches it.
        ' Other mull types get no end anchors.
        Dim bAnchorClip_Start As Boolean = False
        Dim bAnchorClip_End As Boolean = False
        Dim bAnchorClipVL_Start As Boolean = False
        Dim bAnchorClipVL_End As Boolean = False
        Dim bStripAnchor_Start As Boolean = False
        Dim bStripAnchor_End As Boolean = False

        Select Case oMull.MullType
            Case MullTypes.Mull
                If Not (oDetails_Variables.bEndsWithinMull_End1 Or oDetails_Variables.bKneeWall_End1_HolesApplied) Then
                    bStripAnchor_Start = True
                End If
                If Not (oDetails_Variables.bEndsWithinMull_End2 Or oDetails_Variables.bKneeWall_End2_HolesApplied) Then
                    bStripAnchor_End = True
                End If

            Case MullTypes.HeadJamb
                If oDetails_Variables.bIsAnyTrueVL Then
                    If Not (oDetails_Variables.bEndsWithinMull_End1 Or oDetails_Variables.bKneeWall_End1_HolesApplied) Then
                        bAnchorClipVL_Start = True
                    End If
                    If Not (oDetails_Variables.bEndsWithinMull_End2 Or oDetails_Variables.bKneeWall_End2_HolesApplied) Then
                        bAnchorClipVL_End = True
                    End If
                Else
                    If Not (oDetails_Variables.bEndsWithinMull_End1 Or oDetails_Variables.bKneeWall_End1_HolesApplied) Then
                        bAnchorClip_Start = True
                    End If
                    If Not (oDetails_Variables.bEndsWithinMull_End2 Or oDetails_Variables.bKneeWall_End2_HolesApplied) Then
                        bAnchorClip_End = True
                    End If
                End If
        End Select

#End Region 'Set Boolean Flags - Set Anchor Types

#End Region 'Steel Mull Information

#Region " Generate Details "

#Region " Detail 1 - Steel Mull Stiffener "

        ' The stiffener part number is chosen by steel thickness and depth; any combination not
        ' listed keeps "MullStiffener".
        Dim sSledgehammer_Part As String = "MullStiffener"

        ' Select Case on a Single uses exact equality, so only a steel thickness of exactly 0.25
        ' or 0.5 picks a part number.
        Select Case oDetails_Variables.sSteelThickness
            Case 0.25F
                Select Case oDetails_Variables.sMullDepth
                    Case 3.5F
                        sSledgehammer_Part = "MST35-25"
                    Case 4.5F
                        sSledgehammer_Part = "MST45-25"
                    Case 5.5F
                        sSledgehammer_Part = "MST55-25"
                    Case 6.0F
                        sSledgehammer_Part = "MST60-25"
                    Case 6.5F
                        sSledgehammer_Part = "MST65-25"
                End Select
            Case 0.5F
                Select Case oDetails_Variables.sMullDepth
                    Case 3.5F
                        sSledgehammer_Part = "MST35-50"
                    Case 4.5F
                        sSledgehammer_Part = "MST45-50"
                    Case 5.5F
                        sSledgehammer_Part = "MST55-50"
                    Case 6.0F
                        sSledgehammer_Part = "MST60-50"
                    Case 6.5F
                        sSledgehammer_Part = "MST65-50"
                End Select
        End Select

        Dim oDetail1_StickAssembly As MultilevelBomPart
        ' The stiffener is added directly as a MultilevelBomPart with quantity 1, not through
        ' CreatePartByLookup. Every later instruction for it goes through AddNewPartInstruction.
        oDetail1_StickAssembly = New MultilevelBomPart(sSledgehammer_Part, 1.0F)
        oMullAssembly.Parts.Add(oDetail1_StickAssembly)
        sAdditionallDetail = "Steel Stiffener "

        ' The size text is thickness x depth x length, each rounded with a 1/64 step and turned
        ' into a fraction. The length is rounded twice, first with a fine step. The same text is
        ' reused in the purchase description.
        Dim sHeightAttribute As String = ""
        sHeightAttribute = sHeightAttribute & CommonConstants.Num2Frac(MathHelpers.Round(CDbl(oDetails_Variables.sSteelThickness), 0.015625, GeneralMath.RoundDirection.Nearest)) & """ x "
        sHeightAttribute = sHeightAttribute & CommonConstants.Num2Frac(MathHelpers.Round(CDbl(oDetails_Variables.sMullDepth), 0.015625, GeneralMath.RoundDirection.Nearest)) & """ x "
        sHeightAttribute = sHeightAttribute & CommonConstants.Num2Frac(MathHelpers.Round(MathHelpers.Round(CDbl(oDetails_Variables.sMullLength), 0.0000125, GeneralMath.RoundDirection.Nearest), 0.015625, GeneralMath.RoundDirection.Nearest)) & """"

        sAdditionallDetail &= sHeightAttribute & " "
        ' The visual indicator ends the description, so two mulls of the same size still get
        ' distinct descriptions.
        sAdditionallDetail &= "(" & oMull.VisualIndicator & ")"

        oDetail1_StickAssembly.Description = sAdditionallDetail

        sMullProfile = "BHDMS"

        AddNewPartInstruction(oDetail1_StickAssembly, oMullAssembly, "Profile", sMullProfile)
        AddNewPartInstruction(oDetail1_StickAssembly, oMullAssembly, "Quantity", 1)
        AddNewPartInstruction(oDetail1_StickAssembly, oMullAssembly, "Part Type", "Steel Stiffener")
        ' The width option's display name and the visual indicator are recorded so each steel part
        ' can be traced to its mull.
        AddNewPartInstruction(oDetail1_StickAssembly, oMullAssembly, "Mull Width Option", oMull.CurrentAnswer.DisplayName)
        AddNewPartInstruction(oDetail1_StickAssembly, oMullAssembly, "Mull Visual Indicator", oMull.VisualIndicator)

        ' The loose mull counter gives the same number to the steel's "Field Mull Steel" tag and,
        ' for mull-type mulls, to the wood fillers' "Field Mull Wood/Metal" tag.
        Dim iMullNum As Integer = CSSharedFunctions.BOM_GetLooseMullCounter(oDetails_Variables.oSMG, oMull)

        If oMull.MullType = MullTypes.Mull Then
            ' This one instruction goes through the parent assembly rather than the mull assembly.
            AddNewPartInstruction(oDetail1_StickAssembly, oParentMullAssembly, "Field Mull Steel " & CStr(iMullNum), "True")
        End If

        ' The EDI instructions carry fixed color, length and angle values, plus the part number
        ' chosen above as the legacy part number.
        AddNewPartInstruction(oDetail1_StickAssembly, oMullAssembly, "EDI Color", "QN102QF")
        AddNewPartInstruction(oDetail1_StickAssembly, oMullAssembly, "EDI Length", "0")
        AddNewPartInstruction(oDetail1_StickAssembly, oMullAssembly, "EDI Angle 1", "90")
        AddNewPartInstruction(oDetail1_StickAssembly, oMullAssembly, "EDI Angle 2", "90")

        AddNewPartInstruction(oDetail1_StickAssembly, oMullAssembly, "EDI Legacy Part Number", sSledgehammer_Part)

        ' Only the first connected window's product sequence code is used. With no connected
        ' windows, no sequence instruction is added.
        For Each oWID_Tmp As AWindow In oDetails_Variables.oWList_All
            Dim stringProductSequence As String = CSSharedFunctions.CustomString("ReturnProductSequenceCodeFrame", Common, oWID_Tmp)
            AddNewPartInstruction(oDetail1_StickAssembly, oMullAssembly, "EDI Product Sequence", stringProductSequence)
            Exit For
        Next

        Dim arrParams() As Object
        Dim stringProductionLine As String

        arrParams = New Object() {Common, oMullAssembly}
        ' The production line comes from a routing function in another class of the library,
        ' called by name with Common and this mull assembly.
        stringProductionLine = CStr(LibraryObject.RunPKLibraryClassFunction(1029, "BillOfMaterials_Routings_AssemblyInstructions", "GetProductionLine_Wrapping_Wood", arrParams))

        AddNewPartInstruction(oDetail1_StickAssembly, oMullAssembly, "EDI Destination", stringProductionLine)
        AddNewPartInstruction(oDetail1_StickAssembly, oMullAssembly, "EDI Profile", sMullProfile)

        oDetail1_StickAssembly.SpecialOrder = True

        Dim tempLeadTime As Integer = 10
        If oDetails_Variables.sSteelThickness = 0.5 Then
            tempLeadTime = 10
        End If

        AddNewPartInstruction(oDetail1_StickAssembly, oMullAssembly, "Purchased Leadtime", CStr(tempLeadTime))

#End Region 'Detail 1 - Steel Mull Stiffener

#Region " Review Notes "

        ' These counts of holes, countersinks, slots, notches and hinge holes are filled while the
        ' details are written, and then multiply the per-detail labor times in pricing.
        Dim iMullDetailCount_HoleTotal As Integer = 0
        Dim iMullDetailCount_CountersinkTotal As Integer = 0
        Dim iMullDetailCount_SlotTotal As Integer = 0
        Dim iMullDetailCount_NotchTotal As Integer = 0
        Dim iMullDetailCount_HingeTotal As Integer = 0
        Dim bHasDetails As Boolean = True
        Dim sReviewNotes As New List(Of String)

        If Not bHasDetails Then
            sReviewNotes.Add("No Details Available")
        End If

        ' The aligned-filler and pocket checks run only when the group has more than one mull.
        If oDetails_Variables.oSMG IsNot Nothing AndAlso oDetails_Variables.oSMG.Mulls IsNot Nothing AndAlso oDetails_Variables.oSMG.Mulls.Count > 1 Then
            If oNonFillerMulls.Count > 0 AndAlso oFillerMulls.Count > 0 Then
                Dim bFoundAligned As Boolean = False
                For Each oNonFillerMull As Mull In oNonFillerMulls
                    For Each oFillerMull As Mull In oFillerMulls
                        ' A filler mull lines up with a non-filler mull when both share an
                        ' orientation, the non-filler answer equals the filler answer with "w/
                        ' Fillers" removed and trimmed, and their extents across the run overlap
                        ' by a positive amount.
                        If oNonFillerMull.MullOrientation = oFillerMull.MullOrientation AndAlso oNonFillerMull.CurrentAnswer IsNot Nothing AndAlso oFillerMull.CurrentAnswer IsNot Nothing AndAlso oNonFillerMull.CurrentAnswer.BackendName = Replace(oFillerMull.CurrentAnswerBackendName, "w/ Fillers", "").Trim() Then
                            Dim sOverlap As Single = 0.0F
                            Select Case oNonFillerMull.MullOrientation
                                Case MullOrientations.Horizontal
                                    ' For a horizontal pair the overlap uses their Y ranges, and
                                    ' for a vertical pair their X ranges.
                                    sOverlap = Math.Min(Math.Max(oNonFillerMull.StartY, oNonFillerMull.EndY), Math.Max(oFillerMull.StartY, oFillerMull.EndY)) - Math.Max(Math.Min(oNonFillerMull.StartY, oNonFillerMull.EndY), Math.Min(oFillerMull.StartY, oFillerMull.EndY))
                                Case MullOrientations.Vertical
                                    sOverlap = Math.Min(Math.Max(oNonFillerMull.StartX, oNonFillerMull.EndX), Math.Max(oFillerMull.StartX, oFillerMull.EndX)) - Math.Max(Math.Min(oNonFillerMull.StartX, oNonFillerMull.EndX), Math.Min(oFillerMull.StartX, oFillerMull.EndX))
                            End Select
                            If sOverlap > 0.0F Then
                                bFoundAligned = True
                            End If
                        End If
                        If bFoundAligned Then Exit For
                    Next
                    If bFoundAligned Then Exit For
                Next

                If bFoundAligned Then
                    sReviewNotes.Add("Found aligned steel mulls with and without fillers (verify details and parts)")
                End If
            End If

            ' Shared mulls are standard-type mulls lying above one window of the group and below
            ' another, or right of one window and left of another. Each is listed once.
            Dim oSharedMulls As New MullList
            For Each oWindow1 As AWindow In oDetails_Variables.oSMG.WIDs
                For Each oWindow2 As AWindow In oDetails_Variables.oSMG.WIDs
                    If oWindow1 IsNot oWindow2 Then
                        For Each oTopMull As Mull In oWindow1.TopMulls
                            For Each oBottomMull As Mull In oWindow2.BottomMulls
                                If oTopMull Is oBottomMull AndAlso oTopMull.MullType = MullTypes.Standard AndAlso Not oSharedMulls.Contains(oTopMull) Then
                                    oSharedMulls.Add(oTopMull)
                                End If
                            Next
                        Next
                        For Each oRightMull As Mull In oWindow1.RightMulls
                            For Each oLeftMull As Mull In oWindow2.LeftMulls
                                If oRightMull Is oLeftMull AndAlso oRightMull.MullType = MullTypes.Standard AndAlso Not oSharedMulls.Contains(oRightMull) Then
                                    oSharedMulls.Add(oRightMull)
                                End If
                            Next
                        Next
                    End If
                Next
            Next

            If oSharedMulls.Count > 0 Then
                Dim bFoundPocket As Boolean = False
                ' For each group mull, the shared mulls touching the first and last window on each
                ' of its sides are collected. At either end, a shared mull that touches only one
                ' side marks a pocket.
                For Each oSMGMull As Mull In oDetails_Variables.oSMG.Mulls
                    Dim oMulls_Start1 As New MullList
                    Dim oMulls_End1 As New MullList
                    Dim oMulls_Start2 As New MullList
                    Dim oMulls_End2 As New MullList

                    Select Case oSMGMull.MullOrientation
                        Case MullOrientations.Horizontal
                            ' Horizontal mulls need windows on both sides. The start lists come
                            ' from the left mulls of the first bottom and top windows, and the end
                            ' lists from the right mulls of the last ones.
                            If oSMGMull.BottomWindows.Count > 0 AndAlso oSMGMull.TopWindows.Count > 0 Then
                                For Each oTmpMull As Mull In oSMGMull.BottomWindows(0).LeftMulls
                                    If oSharedMulls.Contains(oTmpMull) Then oMulls_Start1.Add(oTmpMull)
                                Next
                                For Each oTmpMull As Mull In oSMGMull.BottomWindows(oSMGMull.BottomWindows.Count - 1).RightMulls
                                    If oSharedMulls.Contains(oTmpMull) Then oMulls_End1.Add(oTmpMull)
                                Next
                                For Each oTmpMull As Mull In oSMGMull.TopWindows(0).LeftMulls
                                    If oSharedMulls.Contains(oTmpMull) Then oMulls_Start2.Add(oTmpMull)
                                Next
                                For Each oTmpMull As Mull In oSMGMull.TopWindows(oSMGMull.TopWindows.Count - 1).RightMulls
                                    If oSharedMulls.Contains(oTmpMull) Then oMulls_End2.Add(oTmpMull)
                                Next
                            End If
                        Case MullOrientations.Vertical
                            ' Vertical mulls use the bottom mulls of the first right and left
                            ' windows for the start, and the top mulls of the last ones for the
                            ' end.
                            If oSMGMull.RightWindows.Count > 0 AndAlso oSMGMull.LeftWindows.Count > 0 Then
                                For Each oTmpMull As Mull In oSMGMull.RightWindows(0).BottomMulls
                                    If oSharedMulls.Contains(oTmpMull) Then oMulls_Start1.Add(oTmpMull)
                                Next
                                For Each oTmpMull As Mull In oSMGMull.RightWindows(oSMGMull.RightWindows.Count - 1).TopMulls
                                    If oSharedMulls.Contains(oTmpMull) Then oMulls_End1.Add(oTmpMull)
                                Next
                                For Each oTmpMull As Mull In oSMGMull.LeftWindows(0).BottomMulls
                                    If oSharedMulls.Contains(oTmpMull) Then oMulls_Start2.Add(oTmpMull)
                                Next
                                For Each oTmpMull As Mull In oSMGMull.LeftWindows(oSMGMull.LeftWindows.Count - 1).TopMulls
                                    If oSharedMulls.Contains(oTmpMull) Then oMulls_End2.Add(oTmpMull)
                                Next
                            End If
                    End Select

                    For Each oSharedMull As Mull In oSharedMulls
                        ' A one-sided shared mull at the start is excused when a knee wall mull of
                        ' the other orientation ends where this mull starts, and the knee wall's
                        ' extended span overlaps this mull's cross extent by a positive amount.
                        ' Otherwise it counts as a pocket.
                        If (oMulls_Start1.Count > 0 Or oMulls_Start2.Count > 0) AndAlso ((oMulls_Start1.Contains(oSharedMull) And Not oMulls_Start2.Contains(oSharedMull)) Or (Not oMulls_Start1.Contains(oSharedMull) And oMulls_Start2.Contains(oSharedMull))) Then
                            Dim bCoveredAtStart As Boolean = False
                            For Each oKneeWallMull As Mull In oAllMulls
                                If dGeoMullsInfo.ContainsKey(oKneeWallMull) AndAlso oKneeWallMull.MullOrientation <> oSMGMull.MullOrientation Then
                                    Select Case oSMGMull.MullOrientation
                                        Case MullOrientations.Horizontal
                                            If CommonConstants.SinglesAreEqual(oSMGMull.StartX, oKneeWallMull.EndX) Then
                                                ' The knee wall span here includes its sExtendEnd1
                                                ' and sExtendEnd2, so an extension can cover a
                                                ' pocket that the bare mull would not.
                                                Dim sKneeWallStart As Single = oKneeWallMull.StartY - dGeoMullsInfo(oKneeWallMull).sExtendEnd1
                                                Dim sKneeWallEnd As Single = oKneeWallMull.EndY + dGeoMullsInfo(oKneeWallMull).sExtendEnd2
                                                Dim sOverlap As Single = Math.Min(Math.Max(oSMGMull.StartY, oSMGMull.EndY), Math.Max(sKneeWallStart, sKneeWallEnd)) - Math.Max(Math.Min(oSMGMull.StartY, oSMGMull.EndY), Math.Min(sKneeWallStart, sKneeWallEnd))
                                                If Not CommonConstants.SinglesAreEqual(sOverlap, 0.0F) AndAlso sOverlap > 0.0F Then
                                                    bCoveredAtStart = True
                                                End If
                                            End If
                                        Case MullOrientations.Vertical
                                            If CommonConstants.SinglesAreEqual(oSMGMull.StartY, oKneeWallMull.EndY) Then
                                                Dim sKneeWallStart As Single = oKneeWallMull.StartX - dGeoMullsInfo(oKneeWallMull).sExtendEnd1
                                                Dim sKneeWallEnd As Single = oKneeWallMull.EndX + dGeoMullsInfo(oKneeWallMull).sExtendEnd2
                                                Dim sOverlap As Single = Math.Min(Math.Max(oSMGMull.StartX, oSMGMull.EndX), Math.Max(sKneeWallStart, sKneeWallEnd)) - Math.Max(Math.Min(oSMGMull.StartX, oSMGMull.EndX), Math.Min(sKneeWallStart, sKneeWallEnd))
                                                If Not CommonConstants.SinglesAreEqual(sOverlap, 0.0F) AndAlso sOverlap > 0.0F Then
                                                    bCoveredAtStart = True
                                                End If
                                            End If
                                    End Select
                                End If
                                If bCoveredAtStart Then Exit For
                            Next
                            If Not bCoveredAtStart Then
                                bFoundPocket = True
                            End If
                        End If

                        ' The end check mirrors the start check, except that the knee wall mull
                        ' must start where this mull ends.
                        If (oMulls_End1.Count > 0 Or oMulls_End2.Count > 0) AndAlso ((oMulls_End1.Contains(oSharedMull) And Not oMulls_End2.Contains(oSharedMull)) Or (Not oMulls_End1.Contains(oSharedMull) And oMulls_End2.Contains(oSharedMull))) Then
                            Dim bCoveredAtEnd As Boolean = False
                            For Each oKneeWallMull As Mull In oAllMulls
                                If dGeoMullsInfo.ContainsKey(oKneeWallMull) AndAlso oKneeWallMull.MullOrientation <> oSMGMull.MullOrientation Then
                                    Select Case oSMGMull.MullOrientation
                                        Case MullOrientations.Horizontal
                                            If CommonConstants.SinglesAreEqual(oSMGMull.EndX, oKneeWallMull.StartX) Then
                                                Dim sKneeWallStart As Single = oKneeWallMull.StartY - dGeoMullsInfo(oKneeWallMull).sExtendEnd1
                                                Dim sKneeWallEnd As Single = oKneeWallMull.EndY + dGeoMullsInfo(oKneeWallMull).sExtendEnd2
                                                Dim sOverlap As Single = Math.Min(Math.Max(oSMGMull.StartY, oSMGMull.EndY), Math.Max(sKneeWallStart, sKneeWallEnd)) - Math.Max(Math.Min(oSMGMull.StartY, oSMGMull.EndY), Math.Min(sKneeWallStart, sKneeWallEnd))
                                                If Not CommonConstants.SinglesAreEqual(sOverlap, 0.0F) AndAlso sOverlap > 0.0F Then
                                                    bCoveredAtEnd = True
                                                End If
                                            End If
                                        Case MullOrientations.Vertical
                                            If CommonConstants.SinglesAreEqual(oSMGMull.EndY, oKneeWallMull.StartY) Then
                                                Dim sKneeWallStart As Single = oKneeWallMull.StartX - dGeoMullsInfo(oKneeWallMull).sExtendEnd1
                                                Dim sKneeWallEnd As Single = oKneeWallMull.EndX + dGeoMullsInfo(oKneeWallMull).sExtendEnd2
                                                Dim sOverlap As Single = Math.Min(Math.Max(oSMGMull.StartX, oSMGMull.EndX), Math.Max(sKneeWallStart, sKneeWallEnd)) - Math.Max(Math.Min(oSMGMull.StartX, oSMGMull.EndX), Math.Min(sKneeWallStart, sKneeWallEnd))
                                                If Not CommonConstants.SinglesAreEqual(sOverlap, 0.0F) AndAlso sOverlap > 0.0F Then
                                                    bCoveredAtEnd = True
                                                End If
                                            End If
                                    End Select
                                End If
                                If bCoveredAtEnd Then Exit For
                            Next
                            If Not bCoveredAtEnd Then
                                bFoundPocket = True
                            End If
                        End If

                        ' One pocket is enough; the loops stop at the first one found.
                        If bFoundPocket Then Exit For
                    Next
                    If bFoundPocket Then Exit For
                Next

                If bFoundPocket Then
                    sReviewNotes.Add("Found pocket directly adjacent to steel mull (verify details and parts)")
                End If
            End If
        End If

        ' A vertical steel mull is flagged for review when any connected exterior door has no door
        ' sill, where a blank value counts the same as "No Sill".
        If oMull.MullOrientation = MullOrientations.Vertical Then
            Dim bFoundNoSillDoor As Boolean = False
            For Each oWID As AWindow In oDetails_Variables.oWList_All
                If CSSharedFunctions.CC_IsExteriorDoor(oWID) Then
                    Dim sDoorSill As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(CType(oWID.ParentWrapping, VSAWrapping), "Casing-Jambs-Trim", "Door Sill", True, "")
                    If sDoorSill = "" Or sDoorSill = "No Sill" Then
                        bFoundNoSillDoor = True
                        Exit For
                    End If
                End If
            Next
            If bFoundNoSillDoor Then
                sReviewNotes.Add("Attached to a ""No Sill"" Door (verify details and parts)")
            End If
        End If

        ' A horizontal steel mull is flagged for review when any connected window is a corner unit
        ' on either side.
        If oMull.MullOrientation = MullOrientations.Horizontal Then
            Dim bFoundCorner As Boolean = False
            For Each oWID As AWindow In oDetails_Variables.oWList_All
                If CSSharedFunctions.CC_IsCornerOnLeftSide(oWID) Or CSSharedFunctions.CC_IsCornerOnRightSide(oWID) Then
                    bFoundCorner = True
                    Exit For
                End If
            Next
            If bFoundCorner Then
                sReviewNotes.Add("Attached to a Corner Unit (verify details and parts)")
            End If
        End If

        ' Overrides on both surfaces leave the countersink surface undecided, which is flagged for
        ' review.
        If oTackCountersinkInfo.bOverrideTackCountersinkOnSurfaceA And oTackCountersinkInfo.bOverrideTackCountersinkOnSurfaceB Then
            sReviewNotes.Add("Unable to determine Tack Countersink Surface (verify details and parts)")
        End If

#End Region 'Review Notes

#Region " Steel Details "

        If bHasDetails Then
            Dim sDetails As New List(Of String)
            Dim sDetail As String = ""
            Dim sXLocation As Single = 0.0F
            Dim sHoleSize As Single = 0.0F
            Dim sXEdgeDistance As Single = 0.0F

            ' The stamp instruction states where the detail origin sits on surface A. X runs
            ' across the depth and Y along the run from End 1.
            sDetail = "Stamp (at X/Y Origin on Surface A) = "
            Select Case oMull.MullOrientation
                Case MullOrientations.Horizontal
                    sDetail &= "Exterior/Left"
                Case MullOrientations.Vertical
                    sDetail &= "Exterior/Bottom"
            End Select

            AddNewPartInstruction(oDetail1_StickAssembly, oMullAssembly, "Steel Stamp", sDetail)
            AddNewPartInstruction(oDetail1_StickAssembly, oMullAssembly, "Steel Thickness", CStr(oDetails_Variables.sSteelThickness))
            AddNewPartInstruction(oDetail1_StickAssembly, oMullAssembly, "Steel Depth", CStr(oDetails_Variables.sMullDepth))
            ' Steel Length is rounded with the same two steps as the Y locations, so the last End
            ' 2 slot Y matches it.
            AddNewPartInstruction(oDetail1_StickAssembly, oMullAssembly, "Steel Length", CStr(MathHelpers.Round(MathHelpers.Round(CDbl(oDetails_Variables.sMullLength), 0.0000125, GeneralMath.RoundDirection.Nearest), 0.001, GeneralMath.RoundDirection.Nearest)))

            ' One X location from the helper, asked with Y 0 and kind "Pin", is used for every pin
            ' hole detail.
            sXLocation = WoodMullComponentGeoBom_CreateSteelMullParts_GetDetailXLocation(oDetails_Variables, 0.0F, "Pin")
            sHoleSize = 0.5625F
            sXEdgeDistance = 1.265625F

            If oConnectedSteelInfo.s4WayPinLocations.Count > 0 Then
                iMullDetailCount_HoleTotal += oConnectedSteelInfo.s4WayPinLocations.Count
                sDetail = "Detail = 4-Way Pin Holes"
                sDetail &= "; Description = 0.5625 Diameter Thru Hole"
                sDetail &= "; X-Location = "
                ' An X location is printed only when it lies between the edge distance and the
                ' depth minus the edge distance, with the endpoints included through
                ' SinglesAreEqual. Otherwise the detail says TBD and a review note is added once.
                ' For pins on a 4.5 deep mull, X must fall from 1.265625 to 3.234375.
                If (CommonConstants.SinglesAreEqual(sXLocation, sXEdgeDistance) Or sXLocation > sXEdgeDistance) And (CommonConstants.SinglesAreEqual(sXLocation, oDetails_Variables.sMullDepth - sXEdgeDistance) Or sXLocation < oDetails_Variables.sMullDepth - sXEdgeDistance) Then
                    sDetail &= MathHelpers.Round(CDbl(sXLocation), 0.001, GeneralMath.RoundDirection.Nearest).ToString("0.000")
                Else
                    sDetail &= "TBD"
                    If Not sReviewNotes.Contains("4-Way Pin Holes TBD") Then
                        sReviewNotes.Add("4-Way Pin Holes TBD")
                    End If
                End If
                sDetail &= "; Y-Locations = "
                For iLocation As Integer = 0 To oConnectedSteelInfo.s4WayPinLocations.Count - 1
                    If iLocation > 0 Then
                        sDetail &= ", "
                    End If
                    ' Y values print with three decimals after two roundings. They are already
                    ' relative to the steel's start.
                    sDetail &= MathHelpers.Round(MathHelpers.Round(CDbl(oConnectedSteelInfo.s4WayPinLocations(iLocation)), 0.0000125, GeneralMath.RoundDirection.Nearest), 0.001, GeneralMath.RoundDirection.Nearest).ToString("0.000")
                Next
                sDetails.Add(sDetail)
            End If

            ' 3-way pins are split by countersink surface into their own detail lines, and each
            ' adds to both the hole and countersink counts.
            If oConnectedSteelInfo.s3WayPinLocations_CSSurfaceA.Count > 0 Then
                iMullDetailCount_HoleTotal += oConnectedSteelInfo.s3WayPinLocations_CSSurfaceA.Count
                iMullDetailCount_CountersinkTotal += oConnectedSteelInfo.s3WayPinLocations_CSSurfaceA.Count
                sDetail = "Detail = 3-Way Pin Holes"
                sDetail &= "; Description = 0.5625 Diameter Thru Hole, 0.989 Diameter Countersink (Surface A)"
                sDetail &= "; X-Location = "
                If (CommonConstants.SinglesAreEqual(sXLocation, sXEdgeDistance) Or sXLocation > sXEdgeDistance) And (CommonConstants.SinglesAreEqual(sXLocation, oDetails_Variables.sMullDepth - sXEdgeDistance) Or sXLocation < oDetails_Variables.sMullDepth - sXEdgeDistance) Then
                    sDetail &= MathHelpers.Round(CDbl(sXLocation), 0.001, GeneralMath.RoundDirection.Nearest).ToString("0.000")
                Else
                    sDetail &= "TBD"
                    If Not sReviewNotes.Contains("3-Way Pin Holes TBD") Then
                        sReviewNotes.Add("3-Way Pin Holes TBD")
                    End If
                End If
                sDetail &= "; Y-Locations = "
                For iLocation As Integer = 0 To oConnectedSteelInfo.s3WayPinLocations_CSSurfaceA.Count - 1
                    If iLocation > 0 Then
                        sDetail &= ", "
                    End If
                    sDetail &= MathHelpers.Round(MathHelpers.Round(CDbl(oConnectedSteelInfo.s3WayPinLocations_CSSurfaceA(iLocation)), 0.0000125, GeneralMath.RoundDirection.Nearest), 0.001, GeneralMath.RoundDirection.Nearest).ToString("0.000")
                Next
                sDetails.Add(sDetail)
            End If

            If oConnectedSteelInfo.s3WayPinLocations_CSSurfaceB.Count > 0 Then
                iMullDetailCount_HoleTotal += oConnectedSteelInfo.s3WayPinLocations_CSSurfaceB.Count
                iMullDetailCount_CountersinkTotal += oConnectedSteelInfo.s3WayPinLocations_CSSurfaceB.Count
                sDetail = "Detail = 3-Way Pin Holes"
                sDetail &= "; Description = 0.5625 Diameter Thru Hole, 0.989 Diameter Countersink (Surface B)"
                sDetail &= "; X-Location = "
                If (CommonConstants.SinglesAreEqual(sXLocation, sXEdgeDistance) Or sXLocation > sXEdgeDistance) And (CommonConstants.SinglesAreEqual(sXLocation, oDetails_Variables.sMullDepth - sXEdgeDistance) Or sXLocation < oDetails_Variables.sMullDepth - sXEdgeDistance) Then
                    sDetail &= MathHelpers.Round(CDbl(sXLocation), 0.001, GeneralMath.RoundDirection.Nearest).ToString("0.000")
                Else
                    sDetail &= "TBD"
                    If Not sReviewNotes.Contains("3-Way Pin Holes TBD") Then
                        sReviewNotes.Add("3-Way Pin Holes TBD")
                    End If
                End If
                sDetail &= "; Y-Locations = "
                For iLocation As Integer = 0 To oConnectedSteelInfo.s3WayPinLocations_CSSurfaceB.Count - 1
                    If iLocation > 0 Then
                        sDetail &= ", "
                    End If
                    sDetail &= MathHelpers.Round(MathHelpers.Round(CDbl(oConnectedSteelInfo.s3WayPinLocations_CSSurfaceB(iLocation)), 0.0000125, GeneralMath.RoundDirection.Nearest), 0.001, GeneralMath.RoundDirection.Nearest).ToString("0.000")
                Next
                sDetails.Add(sDetail)
            End If

            ' Mull screw columns need at least 0.75 clearance from each face, so X runs from 0.75
            ' to 3.75 on a 4.5 deep mull.
            sHoleSize = 0.1875F
            sXEdgeDistance = 0.75F
            For Each vPair As KeyValuePair(Of Single, List(Of Single)) In d_MullScrewPatternLocations
                If vPair.Value.Count > 0 Then
                    iMullDetailCount_HoleTotal += vPair.Value.Count
                    sDetail = "Detail = Mull Screw Holes"
                    sDetail &= "; Description = 0.1875 Diameter Thru Hole"
                    sDetail &= "; X-Location = "
                    sXLocation = vPair.Key
                    If (CommonConstants.SinglesAreEqual(sXLocation, sXEdgeDistance) Or sXLocation > sXEdgeDistance) And (CommonConstants.SinglesAreEqual(sXLocation, oDetails_Variables.sMullDepth - sXEdgeDistance) Or sXLocation < oDetails_Variables.sMullDepth - sXEdgeDistance) Then
                        sDetail &= MathHelpers.Round(CDbl(sXLocation), 0.001, GeneralMath.RoundDirection.Nearest).ToString("0.000")
                    Else
                        sDetail &= "TBD"
                        If Not sReviewNotes.Contains("Mull Screw Holes TBD") Then
                            sReviewNotes.Add("Mull Screw Holes TBD")
                        End If
                    End If
                    sDetail &= "; Y-Locations = "
                    For iLocation As Integer = 0 To vPair.Value.Count - 1
                        If iLocation > 0 Then
                            sDetail &= ", "
                        End If
                        sDetail &= MathHelpers.Round(MathHelpers.Round(CDbl(vPair.Value(iLocation)), 0.0000125, GeneralMath.RoundDirection.Nearest), 0.001, GeneralMath.RoundDirection.Nearest).ToString("0.000")
                    Next
                    sDetails.Add(sDetail)
                End If
            Next

            ' Tack screw holes count as both holes and countersinks. The surface named in the text
            ' follows the countersink flag resolved earlier.
            sHoleSize = 0.1875F
            sXEdgeDistance = 0.75F
            For Each vPair As KeyValuePair(Of Single, List(Of Single)) In d_TackScrewPatternLocations
                If vPair.Value.Count > 0 Then
                    iMullDetailCount_HoleTotal += vPair.Value.Count
                    iMullDetailCount_CountersinkTotal += vPair.Value.Count
                    sDetail = "Detail = Tack Screw Holes"
                    sDetail &= "; Description = 0.1875 Diameter Thru Hole, 0.375 Diameter Countersink"
                    If oDetails_Variables.bIsTackCountersinkOnSurfaceA Then
                        sDetail &= " (Surface A)"
                    Else
                        sDetail &= " (Surface B)"
                    End If
                    sDetail &= "; X-Location = "
                    sXLocation = vPair.Key
                    If (CommonConstants.SinglesAreEqual(sXLocation, sXEdgeDistance) Or sXLocation > sXEdgeDistance) And (CommonConstants.SinglesAreEqual(sXLocation, oDetails_Variables.sMullDepth - sXEdgeDistance) Or sXLocation < oDetails_Variables.sMullDepth - sXEdgeDistance) Then
                        sDetail &= MathHelpers.Round(CDbl(sXLocation), 0.001, GeneralMath.RoundDirection.Nearest).ToString("0.000")
                    Else
                        sDetail &= "TBD"
                        If Not sReviewNotes.Contains("Tack Screw Holes TBD") Then
                            sReviewNotes.Add("Tack Screw Holes TBD")
                        End If
                    End If
                    sDetail &= "; Y-Locations = "
                    For iLocation As Integer = 0 To vPair.Value.Count - 1
                        If iLocation > 0 Then
                            sDetail &= ", "
                        End If
                        sDetail &= MathHelpers.Round(MathHelpers.Round(CDbl(vPair.Value(iLocation)), 0.0000125, GeneralMath.RoundDirection.Nearest), 0.001, GeneralMath.RoundDirection.Nearest).ToString("0.000")
                    Next
                    sDetails.Add(sDetail)
                End If
            Next

            ' Knee wall columns use an edge distance of 0, so any X from 0 to the depth prints.
            sHoleSize = 0.1875F
            sXEdgeDistance = 0.0F
            For Each vPair As KeyValuePair(Of Single, List(Of Single)) In d_KneewallSurfaceAPatternLocations
                If vPair.Value.Count > 0 Then
                    iMullDetailCount_HoleTotal += vPair.Value.Count
                    sDetail = "Detail = Kneewall Screw Holes"
                    sDetail &= "; Description = 0.1875 Diameter Thru Hole, 0.375 Diameter Countersink (Surface A)"
                    sDetail &= "; X-Location = "
                    sXLocation = vPair.Key
                    If (CommonConstants.SinglesAreEqual(sXLocation, sXEdgeDistance) Or sXLocation > sXEdgeDistance) And (CommonConstants.SinglesAreEqual(sXLocation, oDetails_Variables.sMullDepth - sXEdgeDistance) Or sXLocation < oDetails_Variables.sMullDepth - sXEdgeDistance) Then
                        sDetail &= MathHelpers.Round(CDbl(sXLocation), 0.001, GeneralMath.RoundDirection.Nearest).ToString("0.000")
                    Else
                        sDetail &= "TBD"
                        If Not sReviewNotes.Contains("Kneewall Screw Holes TBD") Then
                            sReviewNotes.Add("Kneewall Screw Holes TBD")
                        End If
                    End If
                    sDetail &= "; Y-Locations = "
                    For iLocation As Integer = 0 To vPair.Value.Count - 1
                        If iLocation > 0 Then
                            sDetail &= ", "
                        End If
                        sDetail &= MathHelpers.Round(MathHelpers.Round(CDbl(vPair.Value(iLocation)), 0.0000125, GeneralMath.RoundDirection.Nearest), 0.001, GeneralMath.RoundDirection.Nearest).ToString("0.000")
                    Next
                    sDetails.Add(sDetail)
                End If
            Next

            For Each vPair As KeyValuePair(Of Single, List(Of Single)) In d_KneewallSurfaceBPatternLocations
                If vPair.Value.Count > 0 Then
                    iMullDetailCount_HoleTotal += vPair.Value.Count
                    sDetail = "Detail = Kneewall Screw Holes"
                    sDetail &= "; Description = 0.1875 Diameter Thru Hole, 0.375 Diameter Countersink (Surface B)"
                    sDetail &= "; X-Location = "
                    sXLocation = vPair.Key
                    If (CommonConstants.SinglesAreEqual(sXLocation, sXEdgeDistance) Or sXLocation > sXEdgeDistance) And (CommonConstants.SinglesAreEqual(sXLocation, oDetails_Variables.sMullDepth - sXEdgeDistance) Or sXLocation < oDetails_Variables.sMullDepth - sXEdgeDistance) Then
                        sDetail &= MathHelpers.Round(CDbl(sXLocation), 0.001, GeneralMath.RoundDirection.Nearest).ToString("0.000")
                    Else
                        sDetail &= "TBD"
                        If Not sReviewNotes.Contains("Kneewall Screw Holes TBD") Then
                            sReviewNotes.Add("Kneewall Screw Holes TBD")
                        End If
                    End If
                    sDetail &= "; Y-Locations = "
                    For iLocation As Integer = 0 To vPair.Value.Count - 1
                        If iLocation > 0 Then
                            sDetail &= ", "
                        End If
                        sDetail &= MathHelpers.Round(MathHelpers.Round(CDbl(vPair.Value(iLocation)), 0.0000125, GeneralMath.RoundDirection.Nearest), 0.001, GeneralMath.RoundDirection.Nearest).ToString("0.000")
                    Next
                    sDetails.Add(sDetail)
                End If
            Next

            ' Hinge columns also use an edge distance of 0. Hinge holes feed their own count and a
            ' separate labor rate.
            sHoleSize = 0.375F
            sXEdgeDistance = 0.0F
            For Each vPair As KeyValuePair(Of Single, List(Of Single)) In d_HingePatternLocations
                If vPair.Value.Count > 0 Then
                    iMullDetailCount_HingeTotal += vPair.Value.Count
                    sDetail = "Detail = Hinge Screw Holes"
                    sDetail &= "; Description = 0.375 Diameter Thru Hole"
                    sDetail &= "; X-Location = "
                    sXLocation = vPair.Key
                    If (CommonConstants.SinglesAreEqual(sXLocation, sXEdgeDistance) Or sXLocation > sXEdgeDistance) And (CommonConstants.SinglesAreEqual(sXLocation, oDetails_Variables.sMullDepth - sXEdgeDistance) Or sXLocation < oDetails_Variables.sMullDepth - sXEdgeDistance) Then
                        sDetail &= MathHelpers.Round(CDbl(sXLocation), 0.001, GeneralMath.RoundDirection.Nearest).ToString("0.000")
                    Else
                        sDetail &= "TBD"
                        If Not sReviewNotes.Contains("Hinge Screw Holes TBD") Then
                            sReviewNotes.Add("Hinge Screw Holes TBD")
                        End If
                    End If
                    sDetail &= "; Y-Locations = "
                    For iLocation As Integer = 0 To vPair.Value.Count - 1
                        If iLocation > 0 Then
                            sDetail &= ", "
                        End If
                        sDetail &= MathHelpers.Round(MathHelpers.Round(CDbl(vPair.Value(iLocation)), 0.0000125, GeneralMath.RoundDirection.Nearest), 0.001, GeneralMath.RoundDirection.Nearest).ToString("0.000")
                    Next
                    sDetails.Add(sDetail)
                End If
            Next

            ' A TBD raised during the hinge layout gets the same review note even when no hinge
            ' column was written.
            If bHingeHolesTBD AndAlso Not sReviewNotes.Contains("Hinge Screw Holes TBD") Then
                sReviewNotes.Add("Hinge Screw Holes TBD")
            End If

            ' Anchor slots sit at the X the helper gives for "Slot", written as X ± half the
            ' 0.53125 width. On a 4.5 deep mull the slot center must lie from 1.046875 to
            ' 3.453125.
            sXLocation = WoodMullComponentGeoBom_CreateSteelMullParts_GetDetailXLocation(oDetails_Variables, 0.0F, "Slot")
            sHoleSize = 0.53125F
            sXEdgeDistance = 1.046875F

            ' Each end without knee wall holes gets a slot. End 1 spans Y 0 to 1.734, and End 2
            ' spans the last 1.734 of the length. For example, a length of 70 gives 68.266 to
            ' 70.000.
            If Not oDetails_Variables.bKneeWall_End1_HolesApplied Then
                iMullDetailCount_SlotTotal += 1
                sDetail = "Detail = End Anchor Slot (End 1)"
                sDetail &= "; Description = Slot 0.53125 Wide x 1.734375 Deep, 0.0625 Minimum Inside Corner Radius"
                sDetail &= "; X-Location = "
                If (CommonConstants.SinglesAreEqual(sXLocation, sXEdgeDistance) Or sXLocation > sXEdgeDistance) And (CommonConstants.SinglesAreEqual(sXLocation, oDetails_Variables.sMullDepth - sXEdgeDistance) Or sXLocation < oDetails_Variables.sMullDepth - sXEdgeDistance) Then
                    sDetail &= MathHelpers.Round(CDbl(sXLocation - sHoleSize / 2.0F), 0.001, GeneralMath.RoundDirection.Nearest).ToString("0.000")
                    sDetail &= "-" & MathHelpers.Round(CDbl(sXLocation + sHoleSize / 2.0F), 0.001, GeneralMath.RoundDirection.Nearest).ToString("0.000")
                Else
                    sDetail &= "TBD"
                    If Not sReviewNotes.Contains("End Anchor Slot TBD") Then
                        sReviewNotes.Add("End Anchor Slot TBD")
                    End If
                End If
                sDetail &= "; Y-Locations = "
                sDetail &= MathHelpers.Round(MathHelpers.Round(0.0, 0.0000125, GeneralMath.RoundDirection.Nearest), 0.001, GeneralMath.RoundDirection.Nearest).ToString("0.000")
                sDetail &= "-" & MathHelpers.Round(MathHelpers.Round(1.734375, 0.0000125, GeneralMath.RoundDirection.Nearest), 0.001, GeneralMath.RoundDirection.Nearest).ToString("0.000")
                sDetails.Add(sDetail)
            End If

            If Not oDetails_Variables.bKneeWall_End2_HolesApplied Then
                iMullDetailCount_SlotTotal += 1
                sDetail = "Detail = End Anchor Slot (End 2)"
                sDetail &= "; Description = Slot 0.53125 Wide x 1.734375 Deep, 0.0625 Minimum Inside Corner Radius"
                sDetail &= "; X-Location = "
                If (CommonConstants.SinglesAreEqual(sXLocation, sXEdgeDistance) Or sXLocation > sXEdgeDistance) And (CommonConstants.SinglesAreEqual(sXLocation, oDetails_Variables.sMullDepth - sXEdgeDistance) Or sXLocation < oDetails_Variables.sMullDepth - sXEdgeDistance) Then
                    sDetail &= MathHelpers.Round(CDbl(sXLocation - sHoleSize / 2.0F), 0.001, GeneralMath.RoundDirection.Nearest).ToString("0.000")
                    sDetail &= "-" & MathHelpers.Round(CDbl(sXLocation + sHoleSize / 2.0F), 0.001, GeneralMath.RoundDirection.Nearest).ToString("0.000")
                Else
                    sDetail &= "TBD"
                    If Not sReviewNotes.Contains("End Anchor Slot TBD") Then
                        sReviewNotes.Add("End Anchor Slot TBD")
                    End If
                End If
                sDetail &= "; Y-Locations = "
                ' The End 2 slot start is the rounded length minus 1.734375 rounded to 0.001, so
                ' both numbers keep three decimals.
                sDetail &= (MathHelpers.Round(MathHelpers.Round(CDbl(oDetails_Variables.sMullLength), 0.0000125, GeneralMath.RoundDirection.Nearest), 0.001, GeneralMath.RoundDirection.Nearest) - MathHelpers.Round(1.734375, 0.001, GeneralMath.RoundDirection.Nearest)).ToString("0.000")
                sDetail &= "-" & MathHelpers.Round(MathHelpers.Round(CDbl(oDetails_Variables.sMullLength), 0.0000125, GeneralMath.RoundDirection.Nearest), 0.001, GeneralMath.RoundDirection.Nearest).ToString("0.000")
                sDetails.Add(sDetail)
            End If

            ' The door sill notch is cut at End 1 from X = depth - 1.3125 to the full depth and Y
            ' 0 to 0.75. On a 4.5 deep mull that is 3.1875 to 4.5 before rounding.
            sHoleSize = 1.3125F
            If bAddDoorSillNotch Then
                iMullDetailCount_NotchTotal += 1
                sDetail = "Detail = Door Sill Notch (End 1)"
                sDetail &= "; Description = Notch 1.3125 Wide x 0.750 Deep"
                sDetail &= "; X-Location = "
                sDetail &= MathHelpers.Round(CDbl(oDetails_Variables.sMullDepth - sHoleSize), 0.001, GeneralMath.RoundDirection.Nearest).ToString("0.000")
                sDetail &= "-" & MathHelpers.Round(CDbl(oDetails_Variables.sMullDepth), 0.001, GeneralMath.RoundDirection.Nearest).ToString("0.000")
                sDetail &= "; Y-Locations = "
                sDetail &= MathHelpers.Round(MathHelpers.Round(0.0, 0.0000125, GeneralMath.RoundDirection.Nearest), 0.001, GeneralMath.RoundDirection.Nearest).ToString("0.000")
                sDetail &= "-" & MathHelpers.Round(MathHelpers.Round(0.75, 0.0000125, GeneralMath.RoundDirection.Nearest), 0.001, GeneralMath.RoundDirection.Nearest).ToString("0.000")
                sDetails.Add(sDetail)
            End If

            ' Details are numbered in the order built: pins, mull screws, tack screws, knee wall,
            ' hinge, slots, notch. Each becomes "Steel Detail 01", "02" and so on.
            Dim iDetailNumber As Integer = 0
            Dim sAllDetails As String = ""
            For Each sDetailText As String In sDetails
                iDetailNumber += 1
                AddNewPartInstruction(oDetail1_StickAssembly, oMullAssembly, "Steel Detail " & iDetailNumber.ToString("00"), sDetailText)
                sAllDetails &= sDetailText
            Next
        End If

        ' All review notes join into one "Requires RD Review" instruction, separated by commas, in
        ' the order they were added.
        If sReviewNotes.Count > 0 Then
            Dim sReviewText As String = ""
            For Each sNote As String In sReviewNotes
                If sReviewText <> "" Then
                    sReviewText &= ", "
                End If
                sReviewText &= sNote
            Next
            AddNewPartInstruction(oDetail1_StickAssembly, oMullAssembly, "Requires RD Review", sReviewText)
        End If

        ' Only the stamp, size, detail and review instructions feed the checksum, so EDI, field
        ' mull and price instructions do not change it. The checksum appears in both the purchase
        ' description and the fabrication list instruction.
        Dim oFabricationInstructions As New MultilevelBomInstructionList
        For Each oInstruction As MultilevelBomInstruction In oDetail1_StickAssembly.Instructions
            If oInstruction.Name = "Steel Stamp" Or oInstruction.Name = "Steel Thickness" Or oInstruction.Name = "Steel Depth" Or oInstruction.Name = "Steel Length" Or oInstruction.Name.StartsWith("Steel Detail ") Or oInstruction.Name = "Requires RD Review" Then
                oFabricationInstructions.Add(oInstruction)
            End If
        Next

        Dim sChecksum As String = CSSharedFunctions.GetMD5Checksum(oFabricationInstructions)
        AddNewPartInstruction(oDetail1_StickAssembly, oMullAssembly, "PurchaseDescription", oMull.VisualIndicator & ", Size: " & sHeightAttribute & " (" & sChecksum & ")")
        AddNewPartInstruction(oDetail1_StickAssembly, oMullAssembly, "1343W - Steel Stiffener Fabrication List", sChecksum)

#End Region 'Steel Details

#End Region 'Generate Details

#Region " Add Prices "

        ' The price is built from steel by length, powder coating by surface area and labor by
        ' detail counts. Each rate is looked up in pricing table 1703 by description text that
        ' names the steel thickness and, for steel, the depth.
        Dim sCostPart As Single = 0.0F
        If bHasDetails Then
            ' The length is rounded the same way as Steel Length before it is priced.
            Dim sLength As Single = CSng(MathHelpers.Round(MathHelpers.Round(CDbl(oDetails_Variables.sMullLength), 0.0000125, GeneralMath.RoundDirection.Nearest), 0.001, GeneralMath.RoundDirection.Nearest))
            Dim sPricingDescription As String = "-"
            Dim sPricingTable As String = "1703"
            Dim iPricingColumn As Integer = 0

            'Steel pricing by inches
            sPricingDescription = "Steel Stiffener, Cost (Per Inch), " & CStr(oDetails_Variables.sSteelThickness) & " x " & CStr(oDetails_Variables.sMullDepth)
            Dim sCostPerInch As Single = Common.LookupPricingAttr(sPricingDescription, sPricingTable, "-", "-", iPricingColumn)
            sCostPart += sLength * sCostPerInch

            'Powder costs
            sPricingDescription = "Steel Stiffener, Powder Cost (Per SqFt)"
            Dim sPowderCost As Single = Common.LookupPricingAttr(sPricingDescription, sPricingTable, "-", "-", iPricingColumn)
            ' The powder area is the length times the section perimeter 2 × (thickness + depth),
            ' divided by 144 for square feet. For example, 70 long at 0.5 × 4.5 gives 70 × 10 /
            ' 144 ≈ 4.861.
            sCostPart += sLength * ((oDetails_Variables.sSteelThickness + oDetails_Variables.sMullDepth) * 2.0F) / 144.0F * sPowderCost

            'Labor times
            Dim sLaborTime As Single = 0.0F
            sPricingDescription = "Steel Stiffener, Labor Time, Hole, " & CStr(oDetails_Variables.sSteelThickness)
            ' Labor time adds each detail count times its looked-up time, then one cut-to-length
            ' time and one pack-and-label time.
            sLaborTime += iMullDetailCount_HoleTotal * Common.LookupPricingAttr(sPricingDescription, sPricingTable, "-", "-", iPricingColumn)
            sPricingDescription = "Steel Stiffener, Labor Time, Countersink, " & CStr(oDetails_Variables.sSteelThickness)
            sLaborTime += iMullDetailCount_CountersinkTotal * Common.LookupPricingAttr(sPricingDescription, sPricingTable, "-", "-", iPricingColumn)
            sPricingDescription = "Steel Stiffener, Labor Time, Slot, " & CStr(oDetails_Variables.sSteelThickness)
            sLaborTime += iMullDetailCount_SlotTotal * Common.LookupPricingAttr(sPricingDescription, sPricingTable, "-", "-", iPricingColumn)
            sPricingDescription = "Steel Stiffener, Labor Time, Notch, " & CStr(oDetails_Variables.sSteelThickness)
            sLaborTime += iMullDetailCount_NotchTotal * Common.LookupPricingAttr(sPricingDescription, sPricingTable, "-", "-", iPricingColumn)
            sPricingDescription = "Steel Stiffener, Labor Time, Hinge Hole, " & CStr(oDetails_Variables.sSteelThickness)
            sLaborTime += iMullDetailCount_HingeTotal * Common.LookupPricingAttr(sPricingDescription, sPricingTable, "-", "-", iPricingColumn)
            sPricingDescription = "Steel Stiffener, Labor Time, Cut to Lenth"
            sLaborTime += Common.LookupPricingAttr(sPricingDescription, sPricingTable, "-", "-", iPricingColumn)
            sPricingDescription = "Steel Stiffener, Labor Time, Pack and Label"
            sLaborTime += Common.LookupPricingAttr(sPricingDescription, sPricingTable, "-", "-", iPricingColumn)

            'Calculate labor cost by labor multiplier
            sPricingDescription = "Steel Stiffener, Labor Multiplier"
            Dim sLaborCostMultiplier As Single = Common.LookupPricingAttr(sPricingDescription, sPricingTable, "-", "-", iPricingColumn)
            sPricingDescription = "Steel Stiffener, Labor Cost (Per Hour), " & CStr(oDetails_Variables.sSteelThickness)
            Dim sLaborCost As Single = Common.LookupPricingAttr(sPricingDescription, sPricingTable, "-", "-", iPricingColumn)
            ' A multiplier of 0 is treated as 1 so the division below stays defined. The time is
            ' divided by 60 and multiplied by the hourly cost, so looked-up times are taken as
            ' minutes.
            If sLaborCostMultiplier = 0.0F Then
                sLaborCostMultiplier = 1.0F
            End If
            sCostPart += sLaborTime / sLaborCostMultiplier / 60.0F * sLaborCost
        End If

        ' Price and Cost get the same value, rounded to 0.01.
        sCostPart = CSng(MathHelpers.Round(CDbl(sCostPart), 0.01, GeneralMath.RoundDirection.Nearest))

        AddNewPartInstruction(oDetail1_StickAssembly, oMullAssembly, "Price", CStr(sCostPart))
        AddNewPartInstruction(oDetail1_StickAssembly, oMullAssembly, "Cost", CStr(sCostPart))

#End Region 'Add Prices

#Region " Add Parts "

        ' bIncludeHardware only decides whether hardware parts carry the Ship Loose and Field Mull
        ' Hardware instructions; the parts are created either way. Suppose the group's first
        ' window includes a mull kit and this mull shows an answered kit question. The
        ' instructions are then dropped unless the answer is Specify and Include Steel Stiffener
        ' Hardware is Yes.
        Dim bIncludeHardware As Boolean = True
        If oDetails_Variables.oSMG IsNot Nothing AndAlso oDetails_Variables.oSMG.WIDs IsNot Nothing AndAlso oDetails_Variables.oSMG.Mulls IsNot Nothing Then
            Dim bIncludedMullKit As Boolean = CSSharedFunctions.CC_IsSubUnitIncludedMullKit(oDetails_Variables.oSMG.WIDs(0))
            If bIncludedMullKit Then
                Dim oMullKitQuestion As ExtensibleMullQuestion = oMull.QuestionsForSelectedOption("Include Mull Kit For This Mull")
                If oMullKitQuestion IsNot Nothing AndAlso oMullKitQuestion.Visible AndAlso oMullKitQuestion.CurrentAnswer IsNot Nothing AndAlso oMullKitQuestion.CurrentAnswer.Visible Then
                    bIncludeHardware = False
                    If oMullKitQuestion.CurrentAnswerBackendName = "Specify" Then
                        Dim oHardwareQuestion As ExtensibleMullQuestion = oMull.QuestionsForSelectedOption("Include Steel Stiffener Hardware")
                        If oHardwareQuestion IsNot Nothing AndAlso oHardwareQuestion.Visible AndAlso oHardwareQuestion.CurrentAnswer IsNot Nothing AndAlso oHardwareQuestion.CurrentAnswer.Visible AndAlso oHardwareQuestion.CurrentAnswerBackendName = "Yes" Then
                            bIncludeHardware = True
                        End If
                    End If
                End If
            End If
        End If

#Region " Mull Screws "

        sQuantity = 0.0F
        For Each vPair As KeyValuePair(Of Single, List(Of Single)) In d_MullScrewPatternLocations
            If vPair.Value.Count > 0 Then
                sQuantity += vPair.Value.Count
            End If
        Next

        ' Mull screws are ordered only when at least one mull screw hole was laid out.
        If sQuantity > 0.0F Then
            ' One spare screw is added to the hole count, so 4 holes order 5 screws.
            sQuantity += 1

            ' Mull screw length is chosen from both surfaces' jamb thicknesses plus the mull
            ' thickness. For example, 0.5 + 0.5 + 0.75 = 1.75 picks the 8x1-3/4 screw outside
            ' VistaLuxe.
            Dim dSingleMullThickness As Single = sJambThickness_MullB + sJambThickness_MullA + oDetails_Variables.sMullThickness

            ' These instructions go into the shared oPartInstructions list. Once added, they also
            ' reach every later part, including parts whose own condition would not add them.
            If bIncludeHardware And oMull.MullType = MullTypes.Mull Then
                oPartInstructions.Add(New MultilevelBomInstruction("Field Mull Hardware", "True"))
                oPartInstructions.Add(New MultilevelBomInstruction("Ship Loose", "Yes"))
            End If

            If oDetails_Variables.bIsAnyTrueVL Then
                ' With any true VistaLuxe window, each limit is lowered by 1/32. The same 1.75
                ' then falls under 2 - 0.03125 = 1.96875 and picks 8x1-5/8.
                Dim sThicknessAllowance As Single = 0.03125F
                Select Case dSingleMullThickness
                    ' Listing Is < 0 beside the next limit puts negative thicknesses in the same
                    ' TBD case.
                    Case Is < 0.0F, Is < CSng(1.25 - sThicknessAllowance)
                        CreatePartByLookup(oMullAssembly, "Fastener", "BFS", "", "Screw Length TBD (Contact IT/R&D)", sQuantity, "", "Mull Screw", "", oPartInstructions, Nothing)
                    Case Is < CSng(1.5 - sThicknessAllowance)
                        CreatePartByLookup(oMullAssembly, "Fastener", "", "5163890", "Screw 8x1-1/4 #2 SQFH SS (Type 17)", sQuantity, "", "Mull Screw", "", oPartInstructions, Nothing)
                    Case Is < CSng(1.625 - sThicknessAllowance)
                        CreatePartByLookup(oMullAssembly, "Fastener", "", "5154370", "Screw 8x1-1/2 #2 SQFH SS (Type 17)", sQuantity, "", "Mull Screw", "", oPartInstructions, Nothing)
                    Case Is < 2.0F - sThicknessAllowance
                        CreatePartByLookup(oMullAssembly, "Fastener", "", "5164090", "Screw 8x1-5/8 #2 SQFH SS (Type 17)", sQuantity, "", "Mull Screw", "", oPartInstructions, Nothing)
                    Case Is < CSng(2.25 - sThicknessAllowance)
                        CreatePartByLookup(oMullAssembly, "Fastener", "", "5154480", "Screw 8x2 #2 SQFH SS (Type 17)", sQuantity, "", "Mull Screw", "", oPartInstructions, Nothing)
                    Case Else
                        CreatePartByLookup(oMullAssembly, "Fastener", "", "5164170", "Screw 8x2-1/4 #2 SQFH SS (Type 17)", sQuantity, "", "Mull Screw", "", oPartInstructions, Nothing)
                End Select
            Else
                Select Case dSingleMullThickness
                    Case Is < 0.0F, Is < 1.25F
                        CreatePartByLookup(oMullAssembly, "Fastener", "BFS", "", "Screw Length TBD (Contact IT/R&D)", sQuantity, "", "Mull Screw", "", oPartInstructions, Nothing)
                    Case Is < 1.5F
                        CreatePartByLookup(oMullAssembly, "Fastener", "", "5012400", "Screw 8x1-1/4 PFHSMS SS", sQuantity, "", "Mull Screw", "", oPartInstructions, Nothing)
                    Case Is < 1.75F
                        CreatePartByLookup(oMullAssembly, "Fastener", "", "5023990", "Screw 8x1-1/2 PFHSMS SS", sQuantity, "", "Mull Screw", "", oPartInstructions, Nothing)
                    Case Is < 2.0F
                        CreatePartByLookup(oMullAssembly, "Fastener", "", "5033470", "Screw 8x1-3/4 PFHSMS SS", sQuantity, "", "Mull Screw", "", oPartInstructions, Nothing)
                    Case Is < 2.25F
                        CreatePartByLookup(oMullAssembly, "Fastener", "", "5154480", "Screw 8x2 #2 SQFH SS (Type 17)", sQuantity, "", "Mull Screw", "", oPartInstructions, Nothing)
                    Case Is < 3.0F
                        CreatePartByLookup(oMullAssembly, "Fastener", "", "5014060", "Screw 8x2-1/4 PFHWS, ZYEL", sQuantity, "", "Mull Screw", "", oPartInstructions, Nothing)
                    Case Else
                        CreatePartByLookup(oMullAssembly, "Fastener", "", "5075220", "Screw 8x3 PFHSMS SS", sQuantity, "", "Mull Screw", "", oPartInstructions, Nothing)
                End Select
            End If
        End If

#End Region 'Mull Screws

#Region " Tack Screws "

        sQuantity = 0.0F
        For Each vPair As KeyValuePair(Of Single, List(Of Single)) In d_TackScrewPatternLocations
            If vPair.Value.Count > 0 Then
                sQuantity += vPair.Value.Count
            End If
        Next

        If sQuantity > 0.0F Then
            ' Tack screw length uses the mull thickness, plus the steel thickness offset (negative
            ' with fillers), plus the thinner of the two surfaces' tack jamb thicknesses. For
            ' example, 0.75 - 0.125 + 0.5 = 1.125 picks the 8x1 size.
            Dim dSingleMullThickness As Single = oDetails_Variables.sMullThickness + oDetails_Variables.sSteelThicknessOffset

            If sJambThickness_TackB < sJambThickness_TackA Then
                dSingleMullThickness += sJambThickness_TackB
            Else
                dSingleMullThickness += sJambThickness_TackA
            End If

            If bIncludeHardware And oMull.MullType = MullTypes.Mull Then
                oPartInstructions.Add(New MultilevelBomInstruction("Field Mull Hardware", "True"))
                oPartInstructions.Add(New MultilevelBomInstruction("Ship Loose", "Yes"))
            End If

            ' Up to 0.75 is TBD, over 0.75 up to 1 gets the 3/4 screw, and anything thicker gets
            ' the 1 screw. With any true VistaLuxe window, the Type 17 part replaces each size.
            Select Case dSingleMullThickness
                Case Is < 0.0F, Is <= 0.75F
                    CreatePartByLookup(oMullAssembly, "Fastener", "BFS", "", "Screw Length TBD (Contact IT/R&D)", sQuantity, "", "Tack Screw", "", oPartInstructions, Nothing)
                Case Is <= 1.0F
                    If oDetails_Variables.bIsAnyTrueVL Then
                        CreatePartByLookup(oMullAssembly, "Fastener", "", "5153950", "Screw 8x3/4 #2 SQFH SS (Type 17)", sQuantity, "", "Tack Screw", "", oPartInstructions, Nothing)
                    Else
                        CreatePartByLookup(oMullAssembly, "Fastener", "", "5026190", "Screw 8x3/4 PFHSMS, SS", sQuantity, "", "Tack Screw", "", oPartInstructions, Nothing)
                    End If
                Case Else
                    If oDetails_Variables.bIsAnyTrueVL Then
                        CreatePartByLookup(oMullAssembly, "Fastener", "", "5154130", "Screw 8x1 #2 SQFH SS (Type 17)", sQuantity, "", "Tack Screw", "", oPartInstructions, Nothing)
                    Else
                        CreatePartByLookup(oMullAssembly, "Fastener", "", "5012820", "Screw 8x1 PFHSMS, SS", sQuantity, "", "Tack Screw", "", oPartInstructions, Nothing)
                    End If
            End Select
        End If

#End Region 'Tack Screws

#Region " Anchor Plates and Clips "

        ' Anchor plates count one per anchor clip end of either kind.
        sQuantity = 0.0F
        If bAnchorClip_Start Then
            sQuantity += 1
        End If
        If bAnchorClipVL_Start Then
            sQuantity += 1
        End If
        If bAnchorClip_End Then
            sQuantity += 1
        End If
        If bAnchorClipVL_End Then
            sQuantity += 1
        End If
        ' The anchor instruction pairs are added regardless of mull type, unlike the screw and pin
        ' sections.
        If sQuantity > 0.0F Then
            If bIncludeHardware Then
                oPartInstructions.Add(New MultilevelBomInstruction("Ship Loose", "Yes"))
                oPartInstructions.Add(New MultilevelBomInstruction("Field Mull Hardware", "True"))
            End If
            CreatePartByLookup(oMullAssembly, "Hardware", "", "5047450", "3/16 x 2-1/2 x 5 Mull Anchor Plate", sQuantity, "", "Mull Anchor Plate", "", oPartInstructions, Nothing)
        End If

        ' Strip anchor plates count one per strip anchor end.
        sQuantity = 0.0F
        If bStripAnchor_Start Then
            sQuantity += 1
        End If
        If bStripAnchor_End Then
            sQuantity += 1
        End If
        If sQuantity > 0.0F Then
            If bIncludeHardware Then
                oPartInstructions.Add(New MultilevelBomInstruction("Ship Loose", "Yes"))
                oPartInstructions.Add(New MultilevelBomInstruction("Field Mull Hardware", "True"))
            End If
            CreatePartByLookup(oMullAssembly, "Hardware", "", "5160030", "1/4 x 2 x 5 Strip Anchor Plate", sQuantity, "", "Strip Anchor Plate", "", oPartInstructions, Nothing)
        End If

        ' Anchor clips use the same count as the anchor plates above.
        sQuantity = 0.0F
        If bAnchorClip_Start Then
            sQuantity += 1
        End If
        If bAnchorClip_End Then
            sQuantity += 1
        End If
        If bAnchorClipVL_Start Then
            sQuantity += 1
        End If
        If bAnchorClipVL_End Then
            sQuantity += 1
        End If
        If sQuantity > 0.0F Then
            If bIncludeHardware Then
                oPartInstructions.Add(New MultilevelBomInstruction("Ship Loose", "Yes"))
                oPartInstructions.Add(New MultilevelBomInstruction("Field Mull Hardware", "True"))
            End If
            ' The clip size follows the jamb depth of the first connected window; 6.5 or more gets
            ' the 9 x 9 clip.
            If sJambDepth >= 6.5 Then
                CreatePartByLookup(oMullAssembly, "Hardware", "", "5095600", "9 x 9 Mull Anchor Clip", sQuantity, "", "Mull Anchor Clip", "", oPartInstructions, Nothing)
            Else
                CreatePartByLookup(oMullAssembly, "Hardware", "", "5047250", "6-7/8 x 9 Mull Anchor Clip", sQuantity, "", "Mull Anchor Clip", "", oPartInstructions, Nothing)
            End If
        End If

#End Region 'Anchor Plates and Clips

#Region " Window/Door Anchor Screws "

        ' Anchor screws for non-VistaLuxe clips depend on the windows at each clipped end: the
        ' first window on each surface at the start, and the last window on each surface at the
        ' end.
        sQuantity = 0.0F
        If bAnchorClip_Start Then
            sQuantity += 1
        End If
        If bAnchorClip_End Then
            sQuantity += 1
        End If
        If sQuantity > 0.0F Then
            Dim ol_SASHDOORTRANSOM As New WindowList

            If bAnchorClip_Start Then
                If oDetails_Variables.oWList_SurfaceA.Count > 0 Then
                    ol_SASHDOORTRANSOM.Add(oDetails_Variables.oWList_SurfaceA(0))
                End If
                If oDetails_Variables.oWList_SurfaceB.Count > 0 Then
                    ol_SASHDOORTRANSOM.Add(oDetails_Variables.oWList_SurfaceB(0))
                End If
            End If

            If bAnchorClip_End Then
                If oDetails_Variables.oWList_SurfaceA.Count > 0 Then
                    ol_SASHDOORTRANSOM.Add(oDetails_Variables.oWList_SurfaceA(oDetails_Variables.oWList_SurfaceA.Count - 1))
                End If
                If oDetails_Variables.oWList_SurfaceB.Count > 0 Then
                    ol_SASHDOORTRANSOM.Add(oDetails_Variables.oWList_SurfaceB(oDetails_Variables.oWList_SurfaceB.Count - 1))
                End If
            End If

            Dim b_SASH_Transom_Sliding_Pushout As Boolean = False
            Dim i_SASH_Transom_Sliding_Pushoutcount As Integer = 0

            ' A window counts when it is a Heritage, Ultra or Classic casement, awning,
            ' casement-awning picture or French casement. A sash set also counts when it is a
            ' casement-awning transom, or a swinging or sliding door transom whose model is crank
            ' out or push out.
            For Each oWid As AWindow In ol_SASHDOORTRANSOM
                If oWid.SeriesName = "Heritage Series" Or oWid.SeriesName = "Ultra Series" Or oWid.SeriesName = "Classic Series" Then
                    Dim sModel As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWid, "Unit", "Model", True, "")
                    If CSSharedFunctions.CC_IsCasement(oWid) OrElse
                       CSSharedFunctions.CC_IsAwning(oWid) OrElse
                       CSSharedFunctions.CC_IsCasementAwningPicture(oWid) OrElse
                       CSSharedFunctions.CC_IsFrenchCasement(oWid) OrElse
                       (CSSharedFunctions.CC_IsAnySashSet(oWid) AndAlso
                        (CSSharedFunctions.CC_IsCasementAwningTransom(oWid) OrElse
                         ((CSSharedFunctions.CC_IsSwingingDoorTransom(oWid) OrElse CSSharedFunctions.CC_IsSlidingDoorTransom(oWid)) AndAlso
                          (sModel.Contains("Crank Out") OrElse sModel.Contains("Push Out"))))) Then
                        i_SASH_Transom_Sliding_Pushoutcount += 1
                    End If
                End If
            Next

            ' Only when every end window counts does each clip take 6 of the 8x1 and 4 of the
            ' 8x2-1/4 screws. Otherwise each clip takes 10 of the 8x3/4. For example, two clips
            ' give 12 and 8, or 20.
            If ol_SASHDOORTRANSOM.Count > 0 AndAlso i_SASH_Transom_Sliding_Pushoutcount = ol_SASHDOORTRANSOM.Count Then
                b_SASH_Transom_Sliding_Pushout = True
            End If

            If bIncludeHardware Then
                oPartInstructions.Add(New MultilevelBomInstruction("Ship Loose", "Yes"))
                oPartInstructions.Add(New MultilevelBomInstruction("Field Mull Hardware", "True"))
            End If

            If b_SASH_Transom_Sliding_Pushout Then
                CreatePartByLookup(oMullAssembly, "Fastener", "", "5012820", "Screw 8x1 PFHSMS SS", sQuantity * 6.0F, "", "Anchor Screw", "", oPartInstructions, Nothing)
                CreatePartByLookup(oMullAssembly, "Fastener", "", "5014060", "Screw 8x2-1/4 PFHWS, ZYEL", sQuantity * 4.0F, "", "Anchor Screw", "", oPartInstructions, Nothing)
            Else
                CreatePartByLookup(oMullAssembly, "Fastener", "", "5026190", "Screw 8x3/4 PFHSMS SS", sQuantity * 10.0F, "", "Anchor Screw", "", oPartInstructions, Nothing)
            End If
        End If

        ' VistaLuxe anchor clips take 10 screws each.
        sQuantity = 0.0F
        If bAnchorClipVL_Start Then
            sQuantity += 1
        End If
        If bAnchorClipVL_End Then
            sQuantity += 1
        End If
        If sQuantity > 0.0F Then
            If bIncludeHardware Then
                oPartInstructions.Add(New MultilevelBomInstruction("Ship Loose", "Yes"))
                oPartInstructions.Add(New MultilevelBomInstruction("Field Mull Hardware", "True"))
            End If
            CreatePartByLookup(oMullAssembly, "Fastener", "", "5041410", "Screw 9x3/4 PFHSMS SS", sQuantity * 10.0F, "", "Anchor Screw", "", oPartInstructions, Nothing)
        End If

        ' Strip anchors take 6 screws each.
        sQuantity = 0.0F
        If bStripAnchor_Start Then
            sQuantity += 1
        End If
        If bStripAnchor_End Then
            sQuantity += 1
        End If
        If sQuantity > 0.0F Then
            If bIncludeHardware Then
                oPartInstructions.Add(New MultilevelBomInstruction("Ship Loose", "Yes"))
                oPartInstructions.Add(New MultilevelBomInstruction("Field Mull Hardware", "True"))
            End If
            CreatePartByLookup(oMullAssembly, "Fastener", "", "5127410", "Screw 12x1-3/4 PFHWS, GALV", sQuantity * 6.0F, "", "Anchor Screw", "", oPartInstructions, Nothing)
        End If

#End Region 'Window/Door Anchor Screws

#Region " Anchor Bolts and Pins "

        ' Non-VistaLuxe anchor clips always get a bolt. VistaLuxe clips and strip anchors get a
        ' bolt with 0.5 steel and a pin otherwise. For example, a mull-type mull with 0.25 steel
        ' and strip anchors at both ends gets 2 pins.
        Dim iCounter_Bolt As Integer = 0
        Dim iCounter_Pin As Integer = 0

        If bAnchorClip_Start Then
            iCounter_Bolt += 1
        End If
        If bAnchorClip_End Then
            iCounter_Bolt += 1
        End If

        ' The 0.5 test uses SinglesAreEqual, unlike the exact match that picks the stiffener part
        ' number.
        If CommonConstants.SinglesAreEqual(oDetails_Variables.sSteelThickness, 0.5F) Then
            If bAnchorClipVL_Start Then
                iCounter_Bolt += 1
            End If
            If bAnchorClipVL_End Then
                iCounter_Bolt += 1
            End If
        Else
            If bAnchorClipVL_Start Then
                iCounter_Pin += 1
            End If
            If bAnchorClipVL_End Then
                iCounter_Pin += 1
            End If
        End If

        If CommonConstants.SinglesAreEqual(oDetails_Variables.sSteelThickness, 0.5F) Then
            If bStripAnchor_Start Then
                iCounter_Bolt += 1
            End If
            If bStripAnchor_End Then
                iCounter_Bolt += 1
            End If
        Else
            If bStripAnchor_Start Then
                iCounter_Pin += 1
            End If
            If bStripAnchor_End Then
                iCounter_Pin += 1
            End If
        End If

        sQuantity = iCounter_Bolt
        If sQuantity > 0.0F Then
            If bIncludeHardware Then
                oPartInstructions.Add(New MultilevelBomInstruction("Ship Loose", "Yes"))
                oPartInstructions.Add(New MultilevelBomInstruction("Field Mull Hardware", "True"))
            End If
            CreatePartByLookup(oMullAssembly, "Hardware", "", "5047000", "1/2 Dia 1-1/2 Long Slotted SS Bolt", sQuantity, "", "Anchor Bolt", "", oPartInstructions, Nothing)
        End If

        sQuantity = iCounter_Pin
        If sQuantity > 0.0F Then
            If bIncludeHardware Then
                oPartInstructions.Add(New MultilevelBomInstruction("Ship Loose", "Yes"))
                oPartInstructions.Add(New MultilevelBomInstruction("Field Mull Hardware", "True"))
            End If
            CreatePartByLookup(oMullAssembly, "Hardware", "", "5091740", "1/4 Thick x 1-1/2 Long Strip Anchor/T-Connection Pin", sQuantity, "", "Anchor Pin", "", oPartInstructions, Nothing)
        End If

#End Region 'Anchor Bolts and Pins

#Region " 3-way and 4-way Connection Pins "

        ' Connection pin counts come straight from the connected steel info, split into 3-way and
        ' 4-way and by pin size. Unknown 4-way pins get a TBD part.
        sQuantity = oConnectedSteelInfo.i3WayPin_QuarterInch
        If sQuantity > 0.0F Then
            If bIncludeHardware And oMull.MullType = MullTypes.Mull Then
                oPartInstructions.Add(New MultilevelBomInstruction("Ship Loose", "Yes"))
                oPartInstructions.Add(New MultilevelBomInstruction("Field Mull Hardware", "True"))
            End If
            CreatePartByLookup(oMullAssembly, "Hardware", "", "5091740", "1/4 Thick x 1-1/2 Long Strip Anchor/T-Connection Pin", sQuantity, "", "Connection Pin", "", oPartInstructions, Nothing)
        End If

        sQuantity = oConnectedSteelInfo.i3WayPin_HalfInch
        If sQuantity > 0.0F Then
            If bIncludeHardware And oMull.MullType = MullTypes.Mull Then
                oPartInstructions.Add(New MultilevelBomInstruction("Ship Loose", "Yes"))
                oPartInstructions.Add(New MultilevelBomInstruction("Field Mull Hardware", "True"))
            End If
            CreatePartByLookup(oMullAssembly, "Hardware", "", "5047000", "1/2 Dia 1-1/2 Long T-Connection Bolt", sQuantity, "", "Connection Pin", "", oPartInstructions, Nothing)
        End If

        sQuantity = oConnectedSteelInfo.i4WayPin_QuarterInch
        If sQuantity > 0.0F Then
            If bIncludeHardware And oMull.MullType = MullTypes.Mull Then
                oPartInstructions.Add(New MultilevelBomInstruction("Ship Loose", "Yes"))
                oPartInstructions.Add(New MultilevelBomInstruction("Field Mull Hardware", "True"))
            End If
            CreatePartByLookup(oMullAssembly, "Hardware", "", "5122680", "1/4 Thick x 3-5/8 Long X-Connection Pin", sQuantity, "", "Connection Pin", "", oPartInstructions, Nothing)
        End If

        sQuantity = oConnectedSteelInfo.i4WayPin_HalfInch
        If sQuantity > 0.0F Then
            If bIncludeHardware And oMull.MullType = MullTypes.Mull Then
                oPartInstructions.Add(New MultilevelBomInstruction("Ship Loose", "Yes"))
                oPartInstructions.Add(New MultilevelBomInstruction("Field Mull Hardware", "True"))
            End If
            CreatePartByLookup(oMullAssembly, "Hardware", "", "5160500", "1/2 Dia x 3-5/8 Long X-Connection Pin", sQuantity, "", "Connection Pin", "", oPartInstructions, Nothing)
        End If

        sQuantity = oConnectedSteelInfo.i4WayPin_Unknown
        If sQuantity > 0.0F Then
            If bIncludeHardware And oMull.MullType = MullTypes.Mull Then
                oPartInstructions.Add(New MultilevelBomInstruction("Ship Loose", "Yes"))
                oPartInstructions.Add(New MultilevelBomInstruction("Field Mull Hardware", "True"))
            End If
            CreatePartByLookup(oMullAssembly, "Hardware", "", "", "X-Connection Pin TBD (Contact IT/R&D)", sQuantity, "", "Connection Pin", "", oPartInstructions, Nothing)
        End If

#End Region '3-way and 4-way Connection Pins

#Region " Door Hinge Screws "

        ' Door hinge screws apply to vertical mulls only. They count true VistaLuxe outswing
        ' exterior doors with a hinge color that is neither blank nor a prep, and only doors
        ' hinged on the mull side.
        Select Case oMull.MullOrientation
            Case MullOrientations.Vertical
                Dim iCounter_HingeScrewBlack As Integer = 0
                Dim iCounter_HingeScrewStainless As Integer = 0

                For Each oWID As AWindow In oDetails_Variables.oWList_All
                    If oWID.SeriesName = "VistaLuxe Collection" AndAlso Not CSSharedFunctions.CC_IsComplementaryProducts(oWID) AndAlso CSSharedFunctions.CC_IsExteriorDoor(oWID) Then
                        Dim sOperation As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWID, "Unit", "Operation", True, "")
                        Dim sHinging As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWID, "Unit", "Hinging", True, "")
                        Dim sHingeColor As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWID, "Hardware-Accessories", "Hinge Color", True, "")

                        If sOperation = "Outswing" And Not (sHingeColor = "" Or sHingeColor.Contains("Prep")) Then
                            ' A door more than one panel wide is looked up by its left or right
                            ' slab, otherwise by "Slab".
                            Dim sNumPanelsWide As Single = 0.0F
                            If oWID.ParentWindowset IsNot Nothing AndAlso oWID.ParentWindowset.LayoutQuestions("Number of Panels Wide") IsNot Nothing Then
                                sNumPanelsWide = oWID.ParentWindowset.LayoutQuestions("Number of Panels Wide").CurrentFloatValue
                            End If

                            Dim bHingedOnMull As Boolean = False

                            ' A surface A door must return "L" from the hinge side lookup for its
                            ' slab, and a surface B door "R". The lookup takes the door's hinging,
                            ' slab name and operation.
                            If oDetails_Variables.oWList_SurfaceA.Contains(oWID) Then
                                Dim sSlab_SurfaceA As String = "Slab"
                                If sNumPanelsWide > 1.0F Then
                                    sSlab_SurfaceA = "Left Slab"
                                End If
                                Dim sHingeSide_SurfaceA As String = CommonConstants.PK_LookupAttribute(oWID, "202", sHinging, sSlab_SurfaceA, sOperation)
                                If sHingeSide_SurfaceA = "L" Then
                                    bHingedOnMull = True
                                End If
                            End If

                            If oDetails_Variables.oWList_SurfaceB.Contains(oWID) Then
                                Dim sSlab_SurfaceB As String = "Slab"
                                If sNumPanelsWide > 1.0F Then
                                    sSlab_SurfaceB = "Right Slab"
                                End If
                                Dim sHingeSide_SurfaceB As String = CommonConstants.PK_LookupAttribute(oWID, "202", sHinging, sSlab_SurfaceB, sOperation)
                                If sHingeSide_SurfaceB = "R" Then
                                    bHingedOnMull = True
                                End If
                            End If

                            ' Each door hinged on the mull adds 7 screws, black or stainless by
                            ' hinge color. Any other hinge color adds none.
                            If bHingedOnMull Then
                                If sHingeColor.Contains("Black") Then
                                    iCounter_HingeScrewBlack += 7
                                ElseIf sHingeColor.Contains("Satin Nickel") Or sHingeColor = "Stainless Steel" Then
                                    iCounter_HingeScrewStainless += 7
                                End If
                            End If
                        End If
                    End If
                Next

                If iCounter_HingeScrewBlack > 0 Then
                    If bIncludeHardware And oMull.MullType = MullTypes.Mull Then
                        oPartInstructions.Add(New MultilevelBomInstruction("Field Mull Hardware", "True"))
                        oPartInstructions.Add(New MultilevelBomInstruction("Ship Loose", "Yes"))
                    End If
                    CreatePartByLookup(oMullAssembly, "Fastener", "", "5164750", "Screw M5x0.8x30 PFHMS SS ORB", iCounter_HingeScrewBlack, "", "Door Hinge Screw", "", oPartInstructions, Nothing)
                End If

                If iCounter_HingeScrewStainless > 0 Then
                    If bIncludeHardware And oMull.MullType = MullTypes.Mull Then
                        oPartInstructions.Add(New MultilevelBomInstruction("Field Mull Hardware", "True"))
                        oPartInstructions.Add(New MultilevelBomInstruction("Ship Loose", "Yes"))
                    End If
                    CreatePartByLookup(oMullAssembly, "Fastener", "", "5164830", "Screw M5x0.8x30 PFHMS SS", iCounter_HingeScrewStainless, "", "Door Hinge Screw", "", oPartInstructions, Nothing)
                End If
        End Select

#End Region 'Door Hinge Screws

#Region " Installation Instructions and Mull Filler "

        ' Installation instructions are added once for every steel mull that reaches this point.
        If bIncludeHardware Then
            oPartInstructions.Add(New MultilevelBomInstruction("Ship Loose", "Yes"))
            oPartInstructions.Add(New MultilevelBomInstruction("Field Mull Hardware", "True"))
        End If
        CreatePartByLookup(oMullAssembly, "", "", "5109080", "Steel Mull Installation Instructions", 1.0F, "", "Install Instructions", "", oPartInstructions, Nothing)

        ' Wood fillers are added only when the option has fillers: two pine S4S strips as wide as
        ' the mull depth, 0.125 thick, and as long as the steel.
        If oDetails_Variables.sSteelThicknessOffset < 0.0F Then
            sMullProfile = "S4S"
            sAdditionallDetail = "Mull Filler "
            ' The filler description mirrors the steel's size text, using the filler thickness in
            ' place of the steel thickness.
            sAdditionallDetail = sAdditionallDetail & CommonConstants.Num2Frac(MathHelpers.Round(CDbl(-oDetails_Variables.sSteelThicknessOffset), 0.015625, GeneralMath.RoundDirection.Nearest)) & """ x "
            sAdditionallDetail = sAdditionallDetail & CommonConstants.Num2Frac(MathHelpers.Round(CDbl(oDetails_Variables.sMullDepth), 0.015625, GeneralMath.RoundDirection.Nearest)) & """ x "
            sAdditionallDetail = sAdditionallDetail & CommonConstants.Num2Frac(MathHelpers.Round(MathHelpers.Round(CDbl(oDetails_Variables.sMullLength), 0.0000125, GeneralMath.RoundDirection.Nearest), 0.015625, GeneralMath.RoundDirection.Nearest)) & """ "
            sAdditionallDetail = sAdditionallDetail & "(" & oMull.VisualIndicator & ")"

            oPartInstructions.Add(New MultilevelBomInstruction("Species", "Pine"))
            oPartInstructions.Add(New MultilevelBomInstruction("Part Width", CStr(oDetails_Variables.sMullDepth)))
            oPartInstructions.Add(New MultilevelBomInstruction("Part Thickness", CStr(-oDetails_Variables.sSteelThicknessOffset)))
            oPartInstructions.Add(New MultilevelBomInstruction("Cut Length", CStr(MathHelpers.Round(CDbl(oDetails_Variables.sMullLength), 0.0000125, GeneralMath.RoundDirection.Nearest))))
            If oMull.MullType = MullTypes.Mull Then
                ' For mull-type mulls, the fillers carry the same loose mull number tag as the
                ' steel.
                oPartInstructions.Add(New MultilevelBomInstruction("Field Mull Wood/Metal " & CStr(iMullNum), "True"))
            End If
            CreatePartByLookup(oMullAssembly, "Wood Part", sMullProfile, sMullProfile, sAdditionallDetail, 2.0F, "", "Mull Filler", "", oPartInstructions, Nothing)
        End If

#End Region 'Installation Instructions and Mull Filler

#End Region 'Add Parts

    End Sub

End Class
