' Chooses the profile part number for an interior or exterior mull cover in a wood bill of
' materials, and reports the cut width through a ByRef string. The single function first reads the
' mull assembly's width instructions and the first window's answers. It then scans every window of
' that window's sub-mull group to build flags for screens, hardware, operation, awning and
' complementary products, and counts the matching units. Those flags, the mull's orientation and
' the first window's series feed a Select on the part description, where ordered If/ElseIf chains
' pick a profile and width, falling back to 9999 when nothing is picked.
Imports System.Collections.Generic
Imports System.Linq

Partial Public Class BillOfMaterials_Wrapping

    Inherits WeltaRia.VSAPKLibrary

#Region "Profile Part"

    ''' <summary>
    ''' Returns a profile part number and writes the part width into sPartWidth, so the caller reads
    ''' both. sPartWidth is a String, so each numeric width assigned below is converted to text on
    ''' assignment. For exterior covers, and for any branch that sets no width, sPartWidth keeps the
    ''' raw Mull Width instruction value. Common.Windows must hold at least one window, because
    ''' index 0 is read before any check, and the Mull Width instruction is read without a Nothing
    ''' test.
    ''' </summary>
    Private Function GetMullPart_Profile_PartWidth_Wood(ByVal Common As VSACommon, ByVal oMullAssembly As TormeVex.MultilevelBom, ByVal strPartDescription As String, _
                                                        ByVal oMull As WeltaRia.Mull, ByRef sPartWidth As String) As String
        ' Starts empty so that any path which assigns nothing reaches the 9999 fallback at the
        ' end.
        Dim strProfileSelection As String = ""

        ' Instruction width of the mull, and the base for most of the width offsets below.
        Dim fMullWidth As Single
        ' Long dimension of the mull, read by only one branch of the interior chain.
        Dim fTotalWidth As Single

        Dim bPushOutMull As Boolean
        Dim bHardwareAccessoriesAwning As Boolean
        Dim bHardwareAccessoriesRetractableScreen As Boolean
        Dim bOperationOutswing As Boolean
        Dim bBeadedCasing As Boolean
        Dim sMullConnectionType As String
        Dim sMullWidthOption As String
        Dim sInteriorMullCover As String
        Dim sInteriorMullPocket As String
        Dim bComplementaryProducts As Boolean
        ' Set below only when some, but not all, windows of the group pass the series and
        ' complementary test in the counting loop.
        Dim bMullPieceEntirelyAVL As Boolean
        Dim bHDAccessoriesMarvel As Boolean
        ' Its value after the flag loop is the model of the last window scanned, and that value is
        ' what the EP and XL tests in the interior chain read.
        Dim sModel As String
        Dim sMullSeriesName As String


        'Calculate Mull Width
        fMullWidth = GetInstructionValues_Numeric(oMullAssembly.Instructions("Mull Width"))
        ' Seeds the ByRef output with the unadjusted mull width, so 0.5 becomes "0.5". Branches
        ' below overwrite it only when they pick a width.
        sPartWidth = fMullWidth
        ' The sub-mull group and the series both come from the first window only. All windows of
        ' that group are scanned below, but every series test uses this one name.
        Dim oMullGroup As MullHelpers.SubMullGroup = MullHelpers.GetSMGFromWindow(Common.Windows(0))
        sMullSeriesName = Common.Windows(0).SeriesName
        ' Both default to empty so the Select Case tests below see no match, rather than Nothing,
        ' when an instruction is absent.
        sMullWidthOption = ""
        sMullConnectionType = ""
        ' Each instruction is looked up twice: once for the Nothing test and once for its Value.
        If Not oMullAssembly.Instructions("Mull Width Option") Is Nothing Then
            sMullWidthOption = oMullAssembly.Instructions("Mull Width Option").Value
        End If

        If Not oMullAssembly.Instructions("Mull Connection Type") Is Nothing Then
            sMullConnectionType = oMullAssembly.Instructions("Mull Connection Type").Value
        End If

        ' Cover and pocket both start from the same Unit answer. The pocket is later compared with
        ' Traditional only in the branch for the one series handled separately.
        sInteriorMullCover = GetQuestionCurrentBackEndValue(Common.Windows(0), "Unit", "Architectural Detail Package", True)
        sInteriorMullPocket = GetQuestionCurrentBackEndValue(Common.Windows(0), "Unit", "Architectural Detail Package", True)

        ' Artf346805 - Not displaying Interior Mull Pocket in "Per Job Parts" Report when Architecture Package product is selected
        ' Assign variation for the ADD
        If sInteriorMullCover = "Specify" Then
            ' The pocket takes the separate interior mull casing answer only when the cover answer
            ' is Specify; otherwise it keeps the value read above.
            sInteriorMullPocket = GetQuestionCurrentBackEndValue(Common.Windows(0), "Unit", "Interior Mull Casing Architectural Detail", True)

        End If
        ' Reset so that an empty group leaves the model empty instead of unassigned.
        sModel = ""
        ' Stops at the first window with a non-empty model other than the excluded one. With no
        ' such window, sModel ends as the last window's model.
        For Each oWin As AWindow In oMullGroup.WIDs
            sModel = GetQuestionCurrentBackEndValue(oWin, "Unit", "Model", True)
            If sModel.Length > 0 And sModel <> "Ultra" Then
                Exit For
            End If
        Next
        ' Each flag starts False and is only ever set True inside the loop, so a single matching
        ' window sets it for the whole mull.
        bHardwareAccessoriesRetractableScreen = False
        bHDAccessoriesMarvel = False
        bHardwareAccessoriesAwning = False
        bOperationOutswing = False
        bComplementaryProducts = False
        Dim bRetractableScreenRecessedHeadLocation As Boolean = False


        ' Every window of the group is visited with no early exit, so the flags reflect the whole
        ' group.
        For Each wid As AWindow In oMullGroup.WIDs
            ' Overwrites the model chosen by the first loop, so from here on sModel follows the
            ' current window and, after the loop, holds the last window's model.
            sModel = GetQuestionCurrentBackEndValue(wid, "Unit", "Model", True)
            ' The screen flag skips windows whose model contains Crank Out. For example, a Crank
            ' Out window with a retractable screen leaves the flag unchanged.
            If Not sModel.Contains("Crank Out") Then
                If GetQuestionCurrentBackEndValue(wid, "Hardware-Accessories", "Screen", True).Contains("Retractable Screen") Then
                    bHardwareAccessoriesRetractableScreen = True
                End If
            End If

            ' The hardware flag needs three things on the same window: a Crank Out model, the
            ' series tested here, and a Window Hardware answer containing the searched text.
            If sModel.Contains("Crank Out") Then
                If wid.SeriesName = "Ultra Series" Then
                    If GetQuestionCurrentBackEndValue(wid, "Hardware-Accessories", "Window Hardware", True).Contains("Marvel") Then
                        bHDAccessoriesMarvel = True
                    End If
                End If
            End If

            ' Exact match on the answer. The flag is read only when choosing the vertical exterior
            ' cover for a Standard width.
            If GetQuestionCurrentBackEndValue(wid, "Unit", "Operation", True) = "Outswing" Then
                bOperationOutswing = True
            End If
            ' Read only in the Standard width case of the exterior table, where both of its
            ' outcomes assign the same part.
            If CC_IsComplementaryProducts(wid) Then bComplementaryProducts = True
            ' Read only in the hardware branch, where it chooses between two vertical profiles.
            If CC_IsAwning(wid) Then
                bHardwareAccessoriesAwning = True
            End If

            ' Read only in the retractable screen branch with full casing, where it selects 2725
            ' at the mull width plus 2.125.
            If GetQuestionCurrentBackEndValue(wid, "Hardware-Accessories", "Retractable Screen with Recessed Head Location", True) = "Yes" Then
                bRetractableScreenRecessedHeadLocation = True
            End If

        Next

        ' Read from the first window's parent wrapping. Only the first exterior series case reads
        ' it, and there it takes precedence over every other rule.
        bBeadedCasing = GetQuestionCurrentBackEndValue(Common.Windows(0).ParentWrapping, "Casing-Jambs-Trim", "Exterior Casing/Accessories", True).Contains("Beaded Casing")
        ''CP-1382
        If sMullWidthOption.StartsWith("1/4""") Then
            sMullWidthOption = "1/4"" Spread"
        End If
        bMullPieceEntirelyAVL = False

        ' Counts the windows of the group that pass both tests. The operator is And, not AndAlso,
        ' so CC_IsComplementaryProducts runs for every window even when the series does not match.
        If Not oMullGroup Is Nothing Then
            Dim iCountOfVistaLuxeUnitsInMull As Integer = 0
            For Each oWin As AWindow In oMullGroup.WIDs
                If oWin.SeriesName = "VistaLuxe Collection" And CC_IsComplementaryProducts(oWin) Then
                    iCountOfVistaLuxeUnitsInMull = iCountOfVistaLuxeUnitsInMull + 1
                End If
            Next
            ' The flag needs at least one match and fewer matches than windows. With three
            ' windows, one match sets it, while three matches or none leave it False.
            If (iCountOfVistaLuxeUnitsInMull > 0) Then
                If (iCountOfVistaLuxeUnitsInMull <> oMullGroup.WIDs.Count) Then
                    bMullPieceEntirelyAVL = True
                End If
            End If
        End If

        ' Uses Width, or Height for a vertical mull. For example, a vertical mull 60 high gives
        ' 60, which the flagged branch turns into 61.25.
        fTotalWidth = oMull.Width
        If oMull.MullOrientation = MullOrientations.Vertical Then
            fTotalWidth = oMull.Height
        End If

        bPushOutMull = False

        ' AndAlso skips CheckIfPushOutMull when no window has a retractable screen. The flag also
        ' needs the Spread Mull connection type, and in the screen branch it overrides the width
        ' option results.
        If bHardwareAccessoriesRetractableScreen AndAlso (CheckIfPushOutMull(oMull)) Then
            If sMullConnectionType = "Spread Mull" Then
                bPushOutMull = True
            End If
        End If

        ' Only the four descriptions below assign anything. Any other description returns 9999,
        ' with sPartWidth still the raw mull width.
        Select Case strPartDescription

            Case "Interior Mull Cover Horizontal", "Interior Mull Cover Vertical"

                ' The interior cover splits on the first window's series. Every series except the
                ' one named here goes through the profile and width rules. The named series uses
                ' connection type and pocket answers and leaves the width unchanged.
                If Not Common.Windows(0).SeriesName = "Vivante Windows and Doors" Then

                    'collect all windows in the mull and check if any of the sash is boxed individually , rather than bulk boxing of the sides
                    Dim lstAllWindowsInMulti As WindowList = New WindowList
                    ' Windows from all four sides are gathered. A window listed on more than one
                    ' side is simply checked twice, which cannot change an any-match result.
                    lstAllWindowsInMulti.AddRange(oMull.LeftWindows)
                    lstAllWindowsInMulti.AddRange(oMull.RightWindows)
                    lstAllWindowsInMulti.AddRange(oMull.TopWindows)
                    lstAllWindowsInMulti.AddRange(oMull.BottomWindows)

                    ' True if any adjacent window is boxed individually. Every branch below that
                    ' tests it treats it the same as full casing.
                    Dim bUnitBoxedIndividually As Boolean = False
                    For Each oWinInMulti As AWindow In lstAllWindowsInMulti
                        If WoodAddExtensionJambParts_IsUnitBoxedIndividually(oWinInMulti) Then
                            bUnitBoxedIndividually = True
                        End If
                    Next

                    'Artf895693 - optimized this method to avoid calling it repetitively in loop
                    'find out if the mull has any partial boxing connected to it
                    Dim dicMullPartialBoxing As Dictionary(Of Mull, CommonConstants.MilenixInteriorMullCasingInfo) = CSSharedFunctions.GetInteriorMullCasingInfo(oMullGroup)
                    ' A mull absent from the dictionary counts as Full casing. The type is later
                    ' compared by its enum name starting with Full, so any member whose name
                    ' begins that way counts as full.
                    Dim enmIntMullCasingInfoType As CommonConstants.MilenixInteriorMullCasingInfo = CommonConstants.MilenixInteriorMullCasingInfo.Full
                    If dicMullPartialBoxing.ContainsKey(oMull) Then
                        enmIntMullCasingInfoType = dicMullPartialBoxing.Item(oMull)
                    End If

                    ' Every arm, Case Else included, assigns the same default profile. The width
                    ' option therefore has no effect here, and only the ElseIf chain below changes
                    ' the result.
                    Select Case sMullWidthOption
                        Case "Standard"
                            strProfileSelection = "8842"
                        Case "1/4"" Spread"
                            strProfileSelection = "8842"
                        Case "3-1/2"" Depth Steel Stiffener", "1/4"" Steel - 3-1/2"" Depth"
                            strProfileSelection = "8842"
                        Case "4-1/2"" Depth Steel Stiffener", "1/4"" Steel - 4-1/2"" Depth"
                            strProfileSelection = "8842"
                        Case "5-1/2"" Depth Steel Stiffener", "1/4"" Steel - 5-1/2"" Depth"
                            strProfileSelection = "8842"
                        Case "6-1/2"" Depth Steel Stiffener", "1/4"" Steel - 6-1/2"" Depth"
                            strProfileSelection = "8842"
                        Case "1/2"" Spread", "1/2"" Steel - 3-1/2"" Depth", "1/2"" Steel - 4-1/2"" Depth"
                            strProfileSelection = "8842"
                        Case "1"" Spread"
                            strProfileSelection = "8842"
                        Case "1 1/2"" Spread"
                            strProfileSelection = "8842"
                        Case "2"" Spread"
                            strProfileSelection = "8842"
                        Case "2 1/2"" Spread"
                            strProfileSelection = "8842"
                        Case "3"" Spread"
                            strProfileSelection = "8842"
                        Case "3 1/2"" Spread"
                            strProfileSelection = "8842"
                        Case "4"" Spread"
                            strProfileSelection = "8842"
                        Case "5 1/2"" Spread"
                            strProfileSelection = "8842"
                        Case "6"" Spread"
                            strProfileSelection = "8842"
                        Case Else
                            strProfileSelection = "8842"
                    End Select

                    'to adjust for the mull joint - Artf8172
                    sPartWidth = fMullWidth + 1.75
                    ' The default width is the mull width plus 1.75, so 0.5 gives 2.25. In the
                    ' ordered chain below, the first true condition wins; if none holds, the
                    ' default profile and this width stand. Conditions are built with Or and And,
                    ' so every Check call in a condition runs even when an earlier term already
                    ' decides it.
                    If bMullPieceEntirelyAVL Then
                        strProfileSelection = "4184"
                        sPartWidth = 1.25 + fTotalWidth
                    ElseIf (CheckIfCasementAwningMull(oMull) Or CheckIfCasementTransomSashSetProfileInMull(oMull) Or CheckIfCasementTransomDirectSetProfileInMull(oMull)) And oMull.CurrentAnswer.DisplayName = "1/4"" Steel - 4-1/2"" Depth" Then
                        ' Computed once, and used as the part width in every arm of this branch
                        ' that assigns one.
                        Dim ExtraWidthVar As Single = GetInteriorMullCoverWidthThickness(Common, oMullAssembly, oMull, "Width")
                        If enmIntMullCasingInfoType.ToString.StartsWith("Full") Or bUnitBoxedIndividually Then
                            strProfileSelection = "4300"
                            sPartWidth = ExtraWidthVar
                        Else

                            ' Thresholds are checked from the smallest up. A cover width of 2.7
                            ' fails 2.53125 but passes 2.84375, so it selects 4261. Above 3.53125
                            ' no arm assigns, so the default profile and the mull width plus 1.75
                            ' remain.
                            If ExtraWidthVar <= 2.53125 Then 'Artf845144
                                strProfileSelection = "4260"
                                sPartWidth = ExtraWidthVar
                            ElseIf ExtraWidthVar <= 2.84375 Then 'Artf845144
                                strProfileSelection = "4261"
                                sPartWidth = ExtraWidthVar
                            ElseIf ExtraWidthVar <= 3.15625 Then 'Artf845144
                                strProfileSelection = "4262"
                                sPartWidth = ExtraWidthVar
                            ElseIf ExtraWidthVar <= 3.53125 Then 'Artf845144
                                strProfileSelection = "4263"
                                sPartWidth = ExtraWidthVar
                            End If
                        End If

                    ElseIf sMullSeriesName = "Ultra Series" And (CheckIfCasementAwningMull(oMull) Or CheckIfCasementTransomSashSetProfileInMull(oMull)) And CheckIfCasementTransomDirectSetProfileInMull(oMull) And oMull.CurrentAnswer.DisplayName = "Standard" And _
(sModel.Contains("EP") Or sModel.Contains("XL") Or oMull.MullOrientation = MullOrientations.Vertical) And Not bHardwareAccessoriesRetractableScreen Then
                        ' This arm needs the first window's series, a casement or sash-set transom
                        ' mull that is also a direct-set transom mull, a Standard answer, an EP or
                        ' XL last model or vertical orientation, and no retractable screen.
                        ' Without full casing it uses fixed widths: 2.594, or 2.7813 when the
                        ' model contains XL.
                        If enmIntMullCasingInfoType.ToString.StartsWith("Full") Or bUnitBoxedIndividually Then
                            strProfileSelection = "4300"
                            sPartWidth = GetInteriorMullCoverWidthThickness(Common, oMullAssembly, oMull, "Width")
                        Else
                            strProfileSelection = "3006"
                            sPartWidth = 2.594
                            ' XL is tested after the base assignment, so it replaces both the
                            ' profile and the width.
                            If sModel.Contains("XL") Then
                                strProfileSelection = "4282"
                                sPartWidth = 2.7813
                            End If
                        End If


                    ElseIf (CheckIfCasementAwningMull(oMull) Or CheckIfCasementTransomSashSetProfileInMull(oMull) Or CheckIfCasementTransomDirectSetProfileInMull(oMull)) And Not bHardwareAccessoriesRetractableScreen And Not bHDAccessoriesMarvel Then
                        ' Reached for casement-type mulls only when no window has a retractable
                        ' screen or the hardware flag. Full casing or individual boxing takes the
                        ' cover width with 4300.
                        If enmIntMullCasingInfoType.ToString.StartsWith("Full") Or bUnitBoxedIndividually Then
                            strProfileSelection = "4300"
                            sPartWidth = GetInteriorMullCoverWidthThickness(Common, oMullAssembly, oMull, "Width")
                        Else
                            Dim ExtraWidthVar As Single = GetInteriorMullCoverWidthThickness(Common, oMullAssembly, oMull, "Width")
                            ' Bands are tested in ascending order. A cover width of 2.7 passes
                            ' 2.782 and selects 4031. Anything above 3.282 falls to the Else and
                            ' still gets a profile, so this ladder always assigns.
                            If ExtraWidthVar <= 2.1563 Then
                                strProfileSelection = "4025"
                                sPartWidth = ExtraWidthVar
                            ElseIf ExtraWidthVar <= 2.2813 Then
                                strProfileSelection = "4105"
                                sPartWidth = ExtraWidthVar
                            ElseIf ExtraWidthVar <= 2.4063 Then
                                strProfileSelection = "4029"
                                sPartWidth = ExtraWidthVar
                            ElseIf ExtraWidthVar <= 2.5313 Then
                                strProfileSelection = "4027"
                                sPartWidth = ExtraWidthVar
                            ElseIf ExtraWidthVar <= 2.594 Then
                                strProfileSelection = "4256"
                                sPartWidth = ExtraWidthVar
                            ElseIf ExtraWidthVar <= 2.782 Then
                                strProfileSelection = "4031"
                                sPartWidth = ExtraWidthVar
                            ElseIf ExtraWidthVar <= 2.813 Then
                                strProfileSelection = "4123"
                                sPartWidth = ExtraWidthVar
                            ElseIf ExtraWidthVar <= 2.84375 Then
                                strProfileSelection = "4256"
                                sPartWidth = ExtraWidthVar
                            ElseIf ExtraWidthVar <= 2.9063 Then
                                strProfileSelection = "4104"
                                sPartWidth = ExtraWidthVar
                            ElseIf ExtraWidthVar <= 3.1563 Then
                                strProfileSelection = "4106"
                                sPartWidth = ExtraWidthVar
                            ElseIf ExtraWidthVar <= 3.282 Then
                                strProfileSelection = "4172"
                                sPartWidth = ExtraWidthVar
                            Else
                                strProfileSelection = "4256"
                                sPartWidth = ExtraWidthVar
                            End If

                        End If
                    ElseIf bHardwareAccessoriesRetractableScreen And Not CheckIfDoubleHungMull(oMull) Then

                        'Artf349818 - Interior Mullcover Part# Not Appearing for C700 Awning Mulls in Per Job Parts Report
                        If enmIntMullCasingInfoType.ToString.StartsWith("Full") Or bUnitBoxedIndividually Then
                            ' With full casing or individual boxing, a recessed head location on
                            ' any window picks 2725 at the mull width plus 2.125, so 0.5 gives
                            ' 2.625. Otherwise the cover width is used with 4300.
                            If bRetractableScreenRecessedHeadLocation Then
                                strProfileSelection = "2725"
                                sPartWidth = fMullWidth + 2.125
                            Else
                                strProfileSelection = "4300"
                                sPartWidth = GetInteriorMullCoverWidthThickness(Common, oMullAssembly, oMull, "Width")
                            End If
                        Else
                            ' Without full casing, the result depends on orientation, the first
                            ' window's series and the width option. An orientation that is neither
                            ' vertical nor horizontal assigns nothing here and keeps the defaults.
                            If oMull.MullOrientation = MullOrientations.Vertical Then

                                If sMullSeriesName = "Ultra Series" Then

                                    If sMullWidthOption = "Standard" Then
                                        ' The cover width is reduced by 1/32 and then binned. For
                                        ' example, 2.6 becomes 2.56875, which passes only the
                                        ' 2.875 bound and selects 3007. Above 2.875 no Case
                                        ' matches, so the default profile stays with the reduced
                                        ' width. Because sPartWidth is a String, each Case
                                        ' compares its text converted back to a number.
                                        sPartWidth = GetInteriorMullCoverWidthThickness(Common, oMullAssembly, oMull, "Width") - 0.03125
                                        Select Case sPartWidth
                                            Case Is <= 2.25
                                                strProfileSelection = "3008"
                                            Case Is <= 2.5625
                                                strProfileSelection = "3006"
                                            Case Is <= 2.875
                                                strProfileSelection = "3007"
                                        End Select

                                    ElseIf sMullWidthOption = "1/4"" Spread" Then
                                        ' The 1/4" spread uses a fixed width, which differs from
                                        ' the horizontal case: 2.90625 here against 2.28125 there.
                                        strProfileSelection = "4131"
                                        sPartWidth = 2.90625
                                    Else
                                        ' Any other option adds 2.25 to the mull width, so 1 gives
                                        ' 3.25.
                                        strProfileSelection = "4256"
                                        sPartWidth = fMullWidth + 2.25
                                    End If

                                    ' Tested last, so a push-out mull overrides whatever the width
                                    ' option chose and fixes the width at 1.563.
                                    If bPushOutMull Then
                                        strProfileSelection = "4255"
                                        sPartWidth = 1.563
                                    End If
                                Else
                                    '4121 is set only for standard until other mull widths are finalised.
                                    If sMullWidthOption = "Standard" Then
                                        strProfileSelection = "4121"
                                        sPartWidth = 2.5
                                    Else
                                        ' Other options add 2.5 to the mull width, so 1 gives 3.5.
                                        strProfileSelection = "4258"
                                        sPartWidth = fMullWidth + 2.5
                                    End If

                                End If
                            Else
                                ' Mirrors the vertical rules; only the 1/4" spread profile and
                                ' width, and the offsets used for the other series, differ.
                                If oMull.MullOrientation = MullOrientations.Horizontal Then
                                    If sMullSeriesName = "Ultra Series" Then

                                        If sMullWidthOption = "Standard" Then
                                            ' Same 1/32 reduction and the same bins as the
                                            ' vertical case, so a result above 2.875 again keeps
                                            ' the default profile.
                                            sPartWidth = GetInteriorMullCoverWidthThickness(Common, oMullAssembly, oMull, "Width") - 0.03125

                                            Select Case sPartWidth
                                                Case Is <= 2.25
                                                    strProfileSelection = "3008"
                                                Case Is <= 2.5625
                                                    strProfileSelection = "3006"
                                                Case Is <= 2.875
                                                    strProfileSelection = "3007"
                                            End Select
                                        ElseIf sMullWidthOption = "1/4"" Spread" Then
                                            strProfileSelection = "4132"
                                            sPartWidth = 2.28125
                                        Else
                                            strProfileSelection = "4258"
                                            sPartWidth = fMullWidth + 2.25
                                        End If
                                        ' As in the vertical case, push-out is applied last and
                                        ' overrides the width option result.
                                        If bPushOutMull Then
                                            strProfileSelection = "4255"
                                            sPartWidth = 1.563
                                        End If
                                    Else
                                        ' Standard uses a fixed 2.125 width, and other options add
                                        ' the same 2.125 to the mull width, so 1 gives 3.125.
                                        If sMullWidthOption = "Standard" Then
                                            strProfileSelection = "4120"
                                            sPartWidth = 2.125
                                        Else
                                            strProfileSelection = "4258"
                                            sPartWidth = fMullWidth + 2.125
                                        End If
                                    End If
                                End If
                            End If
                        End If

                    ElseIf bHDAccessoriesMarvel Then
                        ' Only a Standard width on a casement-awning mull assigns here; any other
                        ' combination keeps the default profile and the mull width plus 1.75.
                        ' Every assigning arm uses the width 1.281.
                        If oMull.MullOrientation = MullOrientations.Vertical Then
                            If sMullWidthOption = "Standard" AndAlso (CheckIfCasementAwningMull(oMull)) Then
                                If sModel.Contains("XL") Then
                                    ' Vertically, the awning flag chooses between two profiles for
                                    ' each model group. Horizontally, only the XL test matters.
                                    If bHardwareAccessoriesAwning Then
                                        strProfileSelection = "3010"
                                    Else
                                        strProfileSelection = "3009"
                                    End If
                                    sPartWidth = 1.281
                                Else
                                    If bHardwareAccessoriesAwning Then
                                        strProfileSelection = "3007"
                                    Else
                                        strProfileSelection = "3006"
                                    End If
                                    sPartWidth = 1.281
                                End If
                            End If
                        Else
                            If oMull.MullOrientation = MullOrientations.Horizontal Then
                                If sMullWidthOption = "Standard" AndAlso CheckIfCasementAwningMull(oMull) Then
                                    If sModel.Contains("XL") Then
                                        strProfileSelection = "3010"
                                        sPartWidth = 1.281
                                    Else
                                        strProfileSelection = "3008"
                                        sPartWidth = 1.281
                                    End If
                                End If
                            End If
                        End If

                    ElseIf CheckIfInswingDoorMull_InteriorCovers(oMull) Then
                        ' The profile is fixed for inswing door mulls; only the width depends on
                        ' whether the mull is casement-type.
                        strProfileSelection = "2725"
                        'Artf741348 - interior mull cover width should be width of C301 extruded part .11429
                        If CheckIfCasementAwningMull(oMull) Or CheckIfCasementTransomSashSetProfileInMull(oMull) Or CheckIfCasementTransomDirectSetProfileInMull(oMull) Then
                            sPartWidth = GetInteriorMullCoverWidthThickness(Common, oMullAssembly, oMull, "Width")
                        Else
                            ' Other mulls add 0.828125 to the mull width, so 0.5 gives 1.328125.
                            sPartWidth = fMullWidth + 0.828125 'Artf774766
                        End If

                    ElseIf CheckIfDoubleHungMull(oMull) Then


                        ' Profile 2361 needs a direct-set transom, no individually boxed unit, and
                        ' matching jamb bases across the group, so a mull width of 0.5 gives
                        ' 1.875. Otherwise the width is the mull width plus twice the typical
                        ' extension jamb thickness.
                        If CheckIfDoubleHungTransomDirectSetProfileInMull(oMull) And Not bUnitBoxedIndividually And CheckIfAllUnitsSameJambBaseInSMG(Common) Then
                            strProfileSelection = "2361"
                            sPartWidth = fMullWidth + 1.375
                        Else
                            strProfileSelection = "4300"
                            sPartWidth = fMullWidth + WoodAddExtensionJambParts_GetXJBInfo_TypicalThicknesss() * 2
                        End If

                    End If
                ElseIf Common.Windows(0).SeriesName = "Vivante Windows and Doors" Then
                    ' For the series handled separately, the profile comes from the connection
                    ' type and from whether the pocket answer is exactly Traditional. sPartWidth
                    ' is not changed here, and a connection type outside the four tested leaves
                    ' the profile empty, which becomes 9999 at the end.
                    If sMullConnectionType = "Standard Mull" Then
                        If sInteriorMullPocket = "Traditional" Then
                            strProfileSelection = "7011"
                        Else
                            strProfileSelection = "7012"

                        End If

                    ElseIf sMullConnectionType = "Reinforced Mull" Then
                        If sInteriorMullPocket = "Traditional" Then
                            strProfileSelection = "7013"
                        Else
                            strProfileSelection = "7014"

                        End If

                    ElseIf sMullConnectionType = "Spread Mull" Then

                        strProfileSelection = "TBD"
                    ElseIf sMullConnectionType = "Steel Stiffener" Then
                        strProfileSelection = "TBD"
                    End If
                    ' Checked after the connection type, so a match on either steel answer
                    ' overrides the profile chosen from it.
                    If sMullWidthOption = "1/4"" Steel - 4-1/2"" Depth" Or sMullWidthOption = "1/4"" Steel - 3-1/2"" Depth" Then
                        If sInteriorMullPocket = "Traditional" Then
                            strProfileSelection = "7013"
                        Else
                            strProfileSelection = "7014"

                        End If
                    End If
                End If

            ' Exterior covers never change sPartWidth, so it stays the raw mull width. The Select
            ' is on the first window's series, and a series not listed returns 9999.
            Case "Exterior Mull Cover Horizontal", "Exterior Mull Cover Vertical"

                Select Case sMullSeriesName
                    Case "Heritage Series"
                        ' An orientation other than the two listed assigns nothing and returns
                        ' 9999.
                        If bBeadedCasing Then
                            Select Case oMull.MullOrientation
                                Case MullOrientations.Vertical
                                    strProfileSelection = "2955"
                                Case MullOrientations.Horizontal
                                    strProfileSelection = "2476"
                            End Select
                        ElseIf CheckIfCladProfileCasementMull(oMull) Then
                            ' Clad casement mulls come next and take one part regardless of
                            ' orientation.
                            strProfileSelection = "2079"
                        ElseIf (CheckIfCasementAwningMull(oMull) Or CheckIfCasementTransomSashSetProfileInMull(oMull) Or CheckIfCasementTransomDirectSetProfileInMull(oMull)) And Not (CheckIfInswingDoorMull_ExteriorCovers(Common, oMull)) Then
                            ' Casement-type mulls that are not inswing door mulls split by
                            ' orientation. A horizontal one with a mull Width of at least 0.5
                            ' switches to 2031, so 0.5 selects 2031 and 0.375 keeps 2026; the test
                            ' reads oMull.Width, not the instruction width.
                            Select Case oMull.MullOrientation
                                Case MullOrientations.Vertical
                                    strProfileSelection = "2963"

                                Case MullOrientations.Horizontal
                                    strProfileSelection = "2026"
                                    If oMull.Width >= 0.5 Then strProfileSelection = "2031"


                            End Select

                        Else

                            ' Remaining mulls go by width option. For Standard, an inswing door
                            ' wins for both descriptions: it is the last assignment for horizontal
                            ' covers and the first test for vertical ones.
                            Select Case sMullWidthOption
                                Case "Standard"

                                    If strPartDescription = "Exterior Mull Cover Horizontal" Then
                                        strProfileSelection = "2959"
                                        If CheckIfOutswingDoorMull(oMull) Then
                                            strProfileSelection = "2967"
                                        End If

                                        If CheckIfInswingDoorMull_ExteriorCovers(Common, oMull) Then
                                            strProfileSelection = "2723"
                                        End If
                                    End If
                                    If strPartDescription = "Exterior Mull Cover Vertical" Then
                                        If CheckIfInswingDoorMull_ExteriorCovers(Common, oMull) Then
                                            strProfileSelection = "2723"
                                        ElseIf bOperationOutswing Then
                                            strProfileSelection = "2720"
                                        Else
                                            strProfileSelection = "2310"
                                        End If
                                    End If


                                Case Else
                                    ' Every non-Standard option uses one part per description.
                                    If strPartDescription = "Exterior Mull Cover Horizontal" Then
                                        strProfileSelection = "2959"
                                    End If
                                    If strPartDescription = "Exterior Mull Cover Vertical" Then
                                        strProfileSelection = "2723"
                                    End If
                            End Select
                        End If

                    Case "Classic Series"
                        ' Only the Standard option yields a part, and the clad casement check can
                        ' replace it. Every spread or steel option sets empty, and an unlisted
                        ' option leaves it empty, so all of these return 9999.
                        Select Case sMullWidthOption
                            Case "Standard"
                                strProfileSelection = "B5113"
                                If CheckIfCladProfileCasementMull(oMull) Then
                                    strProfileSelection = "2079"
                                End If

                            Case "1/4"" Spread"
                                strProfileSelection = ""
                            Case "3-1/2"" Depth Steel Stiffener", "1/4"" Steel - 3-1/2"" Depth"
                                strProfileSelection = ""
                            Case "4-1/2"" Depth Steel Stiffener", "1/4"" Steel - 4-1/2"" Depth"
                                strProfileSelection = ""
                            Case "5-1/2"" Depth Steel Stiffener", "1/4"" Steel - 5-1/2"" Depth"
                                strProfileSelection = ""
                            Case "6-1/2"" Depth Steel Stiffener", "1/4"" Steel - 6-1/2"" Depth"
                                strProfileSelection = ""
                            Case "1/2"" Spread", "1/2"" Steel - 3-1/2"" Depth", "1/2"" Steel - 4-1/2"" Depth"
                                strProfileSelection = ""
                            Case "1"" Spread"
                                strProfileSelection = ""
                            Case "1 1/2"" Spread"
                                strProfileSelection = ""
                            Case "2"" Spread"
                                strProfileSelection = ""
                            Case "2 1/2"" Spread"
                                strProfileSelection = ""
                            Case "3"" Spread"
                                strProfileSelection = ""
                            Case "3 1/2"" Spread"
                                strProfileSelection = ""
                            Case "4"" Spread"
                                strProfileSelection = ""
                            Case "5 1/2"" Spread"
                                strProfileSelection = ""
                            Case "6"" Spread"
                                strProfileSelection = ""
                        End Select
                    Case "Ultra Series", "VistaLuxe Collection"
                        ' Mulls that are not pocket double-hung map each width option to a part,
                        ' and both arms of the Standard test assign the same value. Options not
                        ' listed leave the profile empty and return 9999.
                        If Not CheckIfPocketDoubleHungMull(oMull) Then
                            Select Case sMullWidthOption
                                Case "Standard"

                                    If sMullSeriesName = "VistaLuxe Collection" And Not bComplementaryProducts Then
                                        strProfileSelection = "BU943"
                                    Else

                                        strProfileSelection = "BU943"
                                    End If
                                Case "1/4"" Spread"
                                    strProfileSelection = "BU817"
                                Case "3-1/2"" Depth Steel Stiffener", "1/4"" Steel - 3-1/2"" Depth"
                                    strProfileSelection = "BU817"
                                Case "4-1/2"" Depth Steel Stiffener", "1/4"" Steel - 4-1/2"" Depth"
                                    strProfileSelection = "BU817"
                                Case "5-1/2"" Depth Steel Stiffener", "1/4"" Steel - 5-1/2"" Depth"
                                    strProfileSelection = "BU817"
                                Case "6-1/2"" Depth Steel Stiffener", "1/4"" Steel - 6-1/2"" Depth"
                                    strProfileSelection = "BU817"
                                Case "1/2"" Spread", "1/2"" Steel - 3-1/2"" Depth", "1/2"" Steel - 4-1/2"" Depth"
                                    strProfileSelection = "BU813"
                                Case "1"" Spread"
                                    strProfileSelection = "BU818"
                                Case "1 1/2"" Spread"
                                    strProfileSelection = "BU814"
                                Case "2"" Spread"
                                    strProfileSelection = "BU815"
                                Case "2 1/2"" Spread"
                                    strProfileSelection = "BU875"
                                Case "3"" Spread"
                                    strProfileSelection = "BU819"
                                Case "3 1/2"" Spread"
                                    strProfileSelection = "BU829"
                                Case "4"" Spread"
                                    strProfileSelection = "BU816"
                                Case "5 1/2"" Spread"
                                    strProfileSelection = "BU861"
                                Case "6"" Spread"
                                    strProfileSelection = "BU852"
                            End Select
                        Else
                            ' Pocket double-hung mulls use orientation-specific tables.
                            ' Horizontally, each option gets the part the vertical table gives to
                            ' the next option: a 1" spread is BU815 vertically and BU875
                            ' horizontally. The explicit 9999 arms give the same code as the end
                            ' fallback.
                            Select Case oMull.MullOrientation
                                Case MullOrientations.Vertical
                                    Select Case sMullWidthOption
                                        Case "Standard"
                                            strProfileSelection = "BU813"
                                        Case "1/4"" Spread"
                                            strProfileSelection = "9999"
                                        Case "3-1/2"" Depth Steel Stiffener", "1/4"" Steel - 3-1/2"" Depth"
                                            strProfileSelection = "9999"
                                        Case "4-1/2"" Depth Steel Stiffener", "1/4"" Steel - 4-1/2"" Depth"
                                            strProfileSelection = "9999"
                                        Case "5-1/2"" Depth Steel Stiffener", "1/4"" Steel - 5-1/2"" Depth"
                                            strProfileSelection = "9999"
                                        Case "6-1/2"" Depth Steel Stiffener", "1/4"" Steel - 6-1/2"" Depth"
                                            strProfileSelection = "9999"
                                        Case "1/2"" Spread", "1/2"" Steel - 3-1/2"" Depth", "1/2"" Steel - 4-1/2"" Depth"
                                            strProfileSelection = "BU814"
                                        Case "1"" Spread"
                                            strProfileSelection = "BU815"
                                        Case "1 1/2"" Spread"
                                            strProfileSelection = "BU875"
                                        Case "2"" Spread"
                                            strProfileSelection = "BU819"
                                        Case "2 1/2"" Spread"
                                            strProfileSelection = "BU829"
                                        Case "3"" Spread"
                                            strProfileSelection = "BU816"
                                        Case "3 1/2"" Spread"
                                            strProfileSelection = "BU861"
                                        Case "4"" Spread"
                                            strProfileSelection = "BU852"
                                        Case "5 1/2"" Spread"
                                            strProfileSelection = "9999"
                                        Case "6"" Spread"
                                            strProfileSelection = "9999"
                                    End Select
                                Case MullOrientations.Horizontal
                                    Select Case sMullWidthOption
                                        Case "Standard"
                                            strProfileSelection = "BU814"
                                        Case "1/4"" Spread"
                                            strProfileSelection = "9999"
                                        Case "3-1/2"" Depth Steel Stiffener", "1/4"" Steel - 3-1/2"" Depth"
                                            strProfileSelection = "9999"
                                        Case "4-1/2"" Depth Steel Stiffener", "1/4"" Steel - 4-1/2"" Depth"
                                            strProfileSelection = "9999"
                                        Case "5-1/2"" Depth Steel Stiffener", "1/4"" Steel - 5-1/2"" Depth"
                                            strProfileSelection = "9999"
                                        Case "6-1/2"" Depth Steel Stiffener", "1/4"" Steel - 6-1/2"" Depth"
                                            strProfileSelection = "9999"
                                        Case "1/2"" Spread", "1/2"" Steel - 3-1/2"" Depth", "1/2"" Steel - 4-1/2"" Depth"
                                            strProfileSelection = "BU815"
                                        Case "1"" Spread"
                                            strProfileSelection = "BU875"
                                        Case "1 1/2"" Spread"
                                            strProfileSelection = "BU819"
                                        Case "2"" Spread"
                                            strProfileSelection = "BU829"
                                        Case "2 1/2"" Spread"
                                            strProfileSelection = "BU816"
                                        Case "3"" Spread"
                                            strProfileSelection = "BU861"
                                        Case "3 1/2"" Spread"
                                            strProfileSelection = "BU852"
                                        Case "4"" Spread"
                                            strProfileSelection = "9999"
                                        Case "5 1/2"" Spread"
                                            strProfileSelection = "9999"
                                        Case "6"" Spread"
                                            strProfileSelection = "9999"
                                    End Select
                            End Select
                        End If

                    ' Exterior covers for this series get one part whatever the orientation or
                    ' width option.
                    Case "Vivante Windows and Doors"
                        strProfileSelection = "7102" 'Renamed the part for Vivante


                End Select

        End Select

        ' Any path that assigned nothing, or assigned empty, returns 9999, the same code assigned
        ' explicitly for unsupported pocket double-hung widths.
        If strProfileSelection = "" Then
            strProfileSelection = "9999"
        End If

        ' sPartWidth has already been written through ByRef, so only the profile is returned.
        Return strProfileSelection

    End Function

#End Region
End Class
