' Builds loose vinyl drip cap parts for a mulled window group and adds them to the shared "Mull
' Components" multilevel BOM. The routine goes on only for the group's first window, so each group
' gets its drip caps once. It gathers head lengths in one of two ways: window by window for
' Teutonic sliding doors and FSC sliding transoms, with screen-mull values folded into one
' combined length, or from the whole group's component segments. Each gathered length becomes one
' or two cut pieces, each carrying color, quantity and orientation instructions, and the parts are
' created through CreatePartByLookup. The BOM is taken from common when it already exists, and a
' new one is added to common only at the end.
Imports TormeVex
Imports WeltaRia.PKLibrary.CSSharedFunctions
Partial Public Class BillOfMaterials_Wrapping
    Inherits WeltaRia.VSAPKLibrary
#Region " WINDOW COMPONENTS COMMON CODE "
   
#End Region
#Region ""
    ''' <summary>
    ''' Produces drip cap parts for the sub mull group that holds common.Windows(0); every window
    ''' lookup below goes through Windows(0) and the group built from it.
    ''' </summary>
    Private Sub VinylAddForgentDripCap_New(ByVal common As VSACommon)
        Dim sMullGroup As MullHelpers.SubMullGroup = MullHelpers.GetSMGFromWindow(CType(common.Windows(0), AWindow))
        Dim cli As New MultilevelBomInstructionList

        Dim sProductSeqCode As String
        ' The product sequence code, the exterior frame color info and the Drip Cap answer are all
        ' read before the first-window check, so they are computed even when the routine then
        ' exits.
        sProductSeqCode = CustomString("ReturnProductSequenceCodeFrame", common.Windows(0).ParentCommon, common.Windows(0))

        Dim spsfcDI As MilenixSpeciesFinishColorInfo
        spsfcDI = GetSpeciesFinishColorDescription(common.Windows(0), "Frame", "Exterior", True)
        Dim asFrameSystemColors As Object = spsfcDI.Color
        Dim asFrameBaseColors As Object = spsfcDI.BaseColor

        Dim ampersand As String = ""
        Dim roughOpeningQNA As String
        ' This backend value is compared later with "Yes (Head Only)" to choose the FenTech radius
        ' part ID.
        roughOpeningQNA = GetQuestionCurrentBackEndValue(CType(common.Windows(0).ParentWrapping, VSAWrapping), "Casing-Jambs-Trim", "Drip Cap", True, ampersand)

        Dim sVinylColor As String = ""
        Dim totalMullMeasurement As Single = 0
        Dim sScreenMakeUp As String = ""
        Dim sComponentName As String = ""
        Dim sVinylDripCapItemDesc As String = ""
        Dim sIdWithCrimp As String = ""
        Dim sVinylHeadDripCapItemDesc As String = ""
        Dim CSLength As Single = 0
        Dim dbsumLength_HM As Single = 0
        Dim dbsumLength_H As Single = 0
        Dim iMullLength As Single = 0
        Dim divideNeeeded As Boolean = False

        ' Only the group's first window continues; the other windows of the same group return
        ' here, which keeps the group from getting duplicate drip caps.
        If sMullGroup.WIDs(0) IsNot common.Windows(0) Then
            Exit Sub
        End If

        Dim sSeriesName As String = common.Windows(0).SeriesName.ToString()
        Dim isSlidingDoor As Object = CC_IsSlidingDoor(common.Windows(0))
        Dim isFSCSliding As Boolean = CC_IsFSCSlidingDoorTransom(common.Windows(0))
        Dim isTeutonicSlidingDoorTransom As Object = CC_IsTeutonicSlidingDoorTransom(common.Windows(0))
        Dim isTeutonic As Boolean = False
        Dim isTransom As Boolean = False
        ' Teutonic needs both the series name and a sliding door. isTransom is set by either
        ' transom check, so an FSC sliding transom counts as a transom and also takes the
        ' per-window branch below.
        If sSeriesName = "Teutonic Series" AndAlso isSlidingDoor Then
            isTeutonic = True
        End If
        If isTeutonicSlidingDoorTransom Or isFSCSliding Then
            isTransom = True
        End If

        Dim bIsFenTech As Boolean = False
        ' One FenTech window anywhere in the group marks the whole group as FenTech.
        For Each oWindow As AWindow In sMullGroup.WIDs
            If CC_IsFenTechUnit(oWindow) Then
                bIsFenTech = True
            End If
        Next

        Dim mBom_WindowComponents As MultilevelBom = Nothing
        ' Reuses the existing BOM so these parts sit with the parts added by other routines; the
        ' same check at the end decides whether a new BOM is added.
        If common.MultiLevelBOM("Mull Components") Is Nothing Then
            mBom_WindowComponents = New MultilevelBom("Mull Components", 1)
        Else
            mBom_WindowComponents = common.MultiLevelBOM("Mull Components")
        End If

        Dim i As Integer, prevIdx As Integer
        Dim aCompSegs As CompSegment()
        Dim aCompSegsAdjusted As CompSegment()
        Dim compSeg As CompSegment, compSegPrev As CompSegment, compSegNext As CompSegment
        Dim sOrientatation As String
        Dim nextIdx As Integer
        Dim windowComponent As MultilevelBomPart
        Dim iLengthForCutLengths As Single

        ' Two-tone colors replace the base color. For example, a system color containing "Silver"
        ' with a different base gives "<system> | Cloud", and any other two-tone gives "<system> |
        ' Sahara". When the two colors match, the base color is used alone.
        If asFrameSystemColors = asFrameBaseColors Then
            sVinylColor = asFrameBaseColors
        Else
            If asFrameSystemColors.Contains("Silver") Or asFrameSystemColors.Contains("Moondance") Then
                asFrameBaseColors = "Cloud"
            Else
                asFrameBaseColors = "Sahara"
            End If
            sVinylColor = asFrameSystemColors & " | " & asFrameBaseColors
        End If

        sComponentName = "Drip Cap"
        ' Longest single drip cap piece; any longer length is halved in the cut loop.
        iMullLength = 240

        ' Teutonic and transom units use MW111, and their lengths also get 1.181 added in the cut
        ' loop; all other units use MW028.
        If isTeutonic Or isTransom Then
            sScreenMakeUp = "MW111"
        Else
            sScreenMakeUp = "MW028"
        End If
        Dim asCompleteMullLengths As List(Of Single) = New List(Of Single)
        Dim asHorizontalMullLengths As List(Of Single) = New List(Of Single)
        Dim asScreenLengths As List(Of Single) = New List(Of Single)

        ' Per-window branch: every Head segment that passes the mull tests is summed into one
        ' combined length rather than kept as separate pieces.
        If isTeutonic Or isFSCSliding Then
            For Each owindow As AWindow In sMullGroup.WIDs
                Dim hasmullAbove As Boolean = False
                Dim hasmullbelow As Boolean = False
                For Each msmull As Mull In sMullGroup.Mulls
                    ' Only mulls with a selected option, an answer and a real type count. A mull
                    ' whose indicator holds "V" and this window's indicator sets hasmullAbove, and
                    ' one with "H" sets hasmullbelow; a mull that matches both letters sets only
                    ' the first flag.
                    If msmull.SelectedMullOption IsNot Nothing AndAlso msmull.CurrentAnswer IsNot Nothing AndAlso msmull.MullType <> MullTypes.None Then
                        If msmull.VisualIndicator.Contains("V") AndAlso msmull.VisualIndicator.Contains(owindow.VisualIndicator) Then
                            hasmullAbove = True
                        ElseIf msmull.VisualIndicator.Contains("H") AndAlso msmull.VisualIndicator.Contains(owindow.VisualIndicator) Then
                            hasmullbelow = True
                        End If
                    End If
                Next
                Dim wl As WindowList = New WindowList()
                wl.Add(owindow)
                ' Segments are fetched for a one-window list so that each window's head length is
                ' measured on its own.
                aCompSegs = GetConfigurationsCompSegs_ADPTempWorkaround(wl, False, False, True)
                If aCompSegs IsNot Nothing Then
                    aCompSegsAdjusted = RotateCompSegments(aCompSegs)

                    For i = 0 To aCompSegsAdjusted.Length - 1

                        compSeg = aCompSegsAdjusted(i)
                        prevIdx = GetPrevSegIndex(i, aCompSegsAdjusted, Nothing)
                        compSegPrev = aCompSegsAdjusted(prevIdx)

                        nextIdx = GetNextSegIndex(i, aCompSegsAdjusted, Nothing)
                        compSegNext = aCompSegsAdjusted(nextIdx)

                        sOrientatation = compSeg.Orientation.ToString
                        Select Case sOrientatation
                            Case "Head"
                                ' With only the V flag, the head is always added. With only the H
                                ' flag, it is added when the window has more than one top mull.
                                ' With both flags, it needs no top mull, exactly one bottom mull
                                ' and at least one side mull.
                                If hasmullAbove AndAlso Not hasmullbelow Then
                                    If (owindow Is sMullGroup.WIDs(0)) Then
                                        asHorizontalMullLengths.Add(compSeg.CompLength)
                                    ElseIf owindow Is sMullGroup.WIDs(sMullGroup.WIDs.Count - 1) Then
                                        asHorizontalMullLengths.Add(compSeg.CompLength)
                                    Else
                                        asHorizontalMullLengths.Add(compSeg.CompLength)
                                    End If
                                ElseIf hasmullbelow AndAlso Not hasmullAbove Then
                                    If owindow.TopMulls.Count > 1 Then
                                        asHorizontalMullLengths.Add(compSeg.CompLength)
                                    End If
                                ElseIf hasmullbelow AndAlso hasmullAbove Then
                                    If owindow.TopMulls.Count = 0 AndAlso owindow.BottomMulls.Count = 1 Then
                                        If owindow.RightMulls.Count = 1 AndAlso owindow.LeftMulls.Count = 0 Then
                                            asHorizontalMullLengths.Add(compSeg.CompLength)
                                        ElseIf owindow.RightMulls.Count = 1 AndAlso owindow.LeftMulls.Count = 1 Then
                                            asHorizontalMullLengths.Add(compSeg.CompLength)
                                        ElseIf owindow.RightMulls.Count = 0 AndAlso owindow.LeftMulls.Count = 1 Then
                                            asHorizontalMullLengths.Add(compSeg.CompLength)
                                        End If

                                    End If
                                ElseIf owindow Is sMullGroup.WIDs(0) Then
                                    ' With neither flag set, only the group's first window
                                    ' contributes its head.
                                    asHorizontalMullLengths.Add(compSeg.CompLength)
                                End If

                        End Select

                    Next
                End If
            Next
            For Each oMull As Mull In sMullGroup.Mulls
                If oMull.SelectedMullOption IsNot Nothing AndAlso oMull.CurrentAnswer IsNot Nothing AndAlso oMull.MullType <> MullTypes.None Then
                    ' Mulls with no orientation and a positive value are collected as screen
                    ' lengths, which are added onto the head total.
                    If oMull.MullOrientation = MullOrientations.None AndAlso oMull.Value > 0 Then
                        asScreenLengths.Add(oMull.Value)
                    End If
                End If
            Next
            For Each dupsegmull As Single In asHorizontalMullLengths

                dbsumLength_H += dupsegmull
            Next
            For Each screenHmulls As Single In asScreenLengths

                dbsumLength_HM += screenHmulls
            Next
            iLengthForCutLengths = 0
            ' Screen lengths count only when at least one head length exists. For example, heads
            ' of 36 and 48 with one screen mull of 12 give 96; with no heads, the screen total is
            ' dropped.
            If asHorizontalMullLengths.Count > 0 AndAlso asScreenLengths.Count > 0 Then
                iLengthForCutLengths = dbsumLength_H + dbsumLength_HM
            Else
                iLengthForCutLengths = dbsumLength_H
            End If
            ' A zero total adds no entry, and then the cut loop below is skipped.
            If iLengthForCutLengths > 0 Then
                asCompleteMullLengths.Add(iLengthForCutLengths)
            End If
        Else
            ' Standard branch: segments are fetched for the whole group, and each Head segment is
            ' kept as its own length.
            aCompSegs = GetConfigurationsCompSegs_ADPTempWorkaround(sMullGroup.WIDs, False, False, True)
            If aCompSegs IsNot Nothing Then
                aCompSegsAdjusted = RotateCompSegments(aCompSegs)

                For i = 0 To aCompSegsAdjusted.Length - 1


                    compSeg = aCompSegsAdjusted(i)
                    prevIdx = GetPrevSegIndex(i, aCompSegsAdjusted, Nothing)
                    compSegPrev = aCompSegsAdjusted(prevIdx)

                    nextIdx = GetNextSegIndex(i, aCompSegsAdjusted, Nothing)
                    compSegNext = aCompSegsAdjusted(nextIdx)

                    sOrientatation = compSeg.Orientation.ToString
                    Select Case sOrientatation
                        Case "Head"
                            asCompleteMullLengths.Add(compSeg.CompLength)
                    End Select

                Next
            End If
        End If
        Dim checkForDripcap As Boolean = False
        ' Tells the loop below whether more than one length is pending; with a single length the
        ' flag starts False, so the first pass ends at once.
        If asCompleteMullLengths.Count > 1 Then
            checkForDripcap = True
        End If
        Dim itoggleToExit As Boolean = False
        Dim iIndexCounter As Integer = 0

        If asCompleteMullLengths.Count > 0 Then
            ' Each head length over 240 is emitted as two halves in a single pass. For example,
            ' 300 gives two pieces of 150. A length of 240 or less gives one piece.
            ' With several lengths, the exit test only applies after the last length of a pass.
            While itoggleToExit = False
                For Each MullMeasurement As Single In asCompleteMullLengths

                    iIndexCounter += 1
                    ' The counter is never reset, so it reaches the list count only on the last
                    ' item of the first pass, and that ends the While.
                    If asCompleteMullLengths.Count = iIndexCounter Then
                        checkForDripcap = False
                    End If
                    CSLength = MullMeasurement
                    divideNeeeded = False
                    ' Example: a Teutonic head of 239.5 becomes 240.681, which is over 240, so it
                    ' is cut as two pieces of 120.3405.
                    If isTeutonic Or isTransom Then
                        CSLength = CSLength + 1.181
                    End If
                    If CSLength > iMullLength Then
                        CSLength = CSLength / 2
                        divideNeeeded = True
                    End If
                    cli.Add(New MultilevelBomInstruction("Cut Length", CSLength))
                    cli.Add(New MultilevelBomInstruction("Color", sVinylColor))
                    cli.Add(New MultilevelBomInstruction("Quantity", 1))
                    cli.Add(New MultilevelBomInstruction("Orienation", "Horizontal"))
                    cli.Add(New MultilevelBomInstruction("Loose Drip Cap", "Yes"))
                    ' The FenTech parts-list instruction is left off for Teutonic and FSC sliding
                    ' units and when the first window is geometric.
                    If bIsFenTech And Not (isTeutonic Or isFSCSliding) AndAlso Not CC_IsGeometric(common.Windows(0)) Then
                        cli.Add(New MultilevelBomInstruction("1342K - Fen-Tech Parts List", "Loose Drip Cap"))
                    End If

                    Dim bRadUnit As Boolean = False
                    For Each Rwindow As AWindow In sMullGroup.WIDs
                        If CC_IsRadiusHead(Rwindow) Then
                            bRadUnit = True : Exit For
                        End If
                    Next
                    ' The special FenTech ID is used only when the group is FenTech, has a
                    ' radius-head window and the Drip Cap answer is "Yes (Head Only)". The third
                    ' argument passed to CreatePartByLookup stays sScreenMakeUp either way.
                    If bIsFenTech And bRadUnit AndAlso roughOpeningQNA = "Yes (Head Only)" Then
                        sIdWithCrimp = "WindowComponent-Fentech"
                    Else
                        sIdWithCrimp = sScreenMakeUp
                    End If
                    sVinylHeadDripCapItemDesc = BOM_CreatePartDescription(sComponentName, "", sVinylColor, "", False)
                    ' CreatePartByLookup clears cli, so the second half gets its own copy.
                    If divideNeeeded Then
                        ' A split length gets two parts built from the same instructions, each
                        ' with the halved cut length and quantity 1.
                        CreatePartByLookup(mBom_WindowComponents, "Vinyl Extrusion", sScreenMakeUp, sIdWithCrimp, sVinylHeadDripCapItemDesc, 1, sVinylColor, sComponentName, sProductSeqCode, CloneMultiLevelBOMInstructionList(cli), Nothing)
                    End If
                    CreatePartByLookup(mBom_WindowComponents, "Vinyl Extrusion", sScreenMakeUp, sIdWithCrimp, sVinylHeadDripCapItemDesc, 1, sVinylColor, sComponentName, sProductSeqCode, cli, Nothing)

                    ' The scan covers every part in the BOM, including parts added earlier, and
                    ' marks any part with the FenTech ID as a special order.
                    For Each windowComponent In mBom_WindowComponents.Parts
                        If windowComponent.ID = "WindowComponent-Fentech" Then
                            windowComponent.SpecialOrder = True
                        End If
                    Next
                    If checkForDripcap = False Then
                        itoggleToExit = True
                    End If
                Next

            End While
        End If

        ' The BOM is added only when it did not exist before; an existing BOM already holds the
        ' new parts.
        If common.MultiLevelBOM("Mull Components") Is Nothing Then
            common.MultiLevelBOM.Add(mBom_WindowComponents)
        End If

    End Sub
#End Region

End Class
