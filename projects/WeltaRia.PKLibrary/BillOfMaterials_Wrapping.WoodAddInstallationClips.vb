' Computes installation clip quantities for wood units and adds them as hardware parts to the
' frame entries of each window's multilevel BOM. For each window, the first routine visits the
' "Frame" children of the "Unit" node and reads the unit type flags and question answers. It
' splits the window width into panel widths, derives head, sill and side clip counts per panel
' from area ratios and flange-length minimums, and adds one lookup part per side that has a
' positive count and no mull. The Vivante routine instead takes one quantity from a custom value
' and runs only for the first window of its sub-mull group. Both routines add their parts through
' CreatePartByLookup.
Imports TormeVex
Imports WeltaRia

Partial Public Class BillOfMaterials_Wrapping
    Inherits VSAPKLibrary

#Region "Wood CWD"

    ''' <summary>
    ''' Walks every window of the elevation and writes clip parts into each matching frame BOM node;
    ''' all working variables are reassigned per frame, so nothing carries over between windows.
    ''' </summary>
    Private Sub WoodAddInstallationClips(ByVal common As AVSACommon)
        Dim currentWindow As AWindow
        Dim flowForUNIT As MultilevelBom
        Dim frameFLOW As MultilevelBom
        Dim isFoldingDoorOrWindow As Boolean
        Dim isDoor As Boolean
        Dim isWindowWithFlange As Boolean
        Dim isInswingFrenchCasement As Boolean
        Dim isFrenchCasement As Boolean
        Dim isDoubleHung As Boolean
        Dim isSingleHung As Boolean
        Dim isSlidingDoor As Boolean
        Dim hasTopMull As Boolean
        Dim hasBottomMull As Boolean
        Dim hasLeftMull As Boolean
        Dim hasRightMull As Boolean
        Dim numberOfUNITPanels As Integer
        Dim listOfUNITPanelWidths As List(Of Single)
        Dim instructionsFRAME As MultilevelBomInstructionList
        Dim isSpecialWide As Boolean
        Dim modifyPanelWidthsDIM As Dimension
        Dim subunitsUNIT As WindowList
        Dim topMull As Mull
        Dim bottomMull As Mull
        Dim leftMull As Mull
        Dim rightMull As Mull
        'input values
        Dim height As Single
        Dim minDistanceFromTopOfUNITToPrimaryOpening As Single
        Dim maxDistanceFromTopOfUNITToPrimaryOpening As Single
        Dim minFlangeLengthForClipInstallation As Single
        Dim minAverageClearWidthPerPanelForClipInstallation As Single
        Dim answerSeriesUNIT As String
        Dim answerModelUNIT As String
        Dim answerInstallationClipsFRAME As String
        Dim installationClipDescription As String
        Dim installationClipLookupValue As String
        Dim answerProductSequenceCodeFRAME As String
        'calculations
        Dim totalTopInstallationClipsForUNIT As Single
        Dim totalBottomInstallationClipsForUNIT As Single
        Dim totalLeftSideInstallationClipsForUNIT As Single
        Dim totalRightSideInstallationClipsForUNIT As Single

        'for every window on the current elevation
        For Each currentWindow In common.Windows
            For Each flowForUNIT In currentWindow.MultiLevelBOM
                'If the Flow item is not aligned with the Unit, then go to the next Flow item
                If flowForUNIT.Name = "Unit" Then
                    'loop through the array for the frame
                    For Each frameFLOW In flowForUNIT
                        ' Only frame children of the unit node receive clips; every other child of
                        ' "Unit" is skipped.
                        If frameFLOW.Name = "Frame" AndAlso Not frameFLOW Is Nothing Then
                            'cache variables that determine conditionality to dramatically improve performance
                            isFoldingDoorOrWindow = CSSharedFunctions.CC_IsFoldingDoorOrWindow(currentWindow)
                            isDoor = CSSharedFunctions.CC_IsDoor(currentWindow)
                            isWindowWithFlange = CSSharedFunctions.CC_IsWindowWithFloorSill(currentWindow)
                            isInswingFrenchCasement = CSSharedFunctions.CC_IsInswingFrenchCasement(currentWindow)
                            isFrenchCasement = CSSharedFunctions.CC_IsFrenchCasement(currentWindow)
                            isDoubleHung = CSSharedFunctions.CC_IsDoubleHung(currentWindow)
                            isSingleHung = CSSharedFunctions.CC_IsSingleHung(currentWindow)
                            isSlidingDoor = CSSharedFunctions.CC_IsSlidingDoor(currentWindow)
                            'get answers to questions in order to pass to functions
                            answerSeriesUNIT = CSSharedFunctions.GetQuestionCurrentBackEndValue(currentWindow, "Unit", "Model", True, "")
                            answerModelUNIT = CSSharedFunctions.GetQuestionCurrentBackEndValue(currentWindow, "Unit", "Hinging", True, "")
                            ' The clip size comes from the parent wrapping's "Casing-Jambs-Trim"
                            ' question, not the window, so all windows under one wrapping share
                            ' the same clip part.
                            answerInstallationClipsFRAME = CSSharedFunctions.GetQuestionCurrentBackEndValue(currentWindow.ParentWrapping, "Casing-Jambs-Trim", "Installation Clips", True, "")
                            answerProductSequenceCodeFRAME = CSSharedFunctions.CustomString("ReturnProductSequenceCodeFrame", currentWindow.ParentCommon, currentWindow)

                            ' These four values drive the whole count: 20 scales the area figures
                            ' into lengths, 140 divides those lengths into counts, 24 is the
                            ' divisor for the per-side minimum, and 16 is the narrow and short
                            ' threshold.
                            minDistanceFromTopOfUNITToPrimaryOpening = 20
                            maxDistanceFromTopOfUNITToPrimaryOpening = 140
                            minFlangeLengthForClipInstallation = 24
                            minAverageClearWidthPerPanelForClipInstallation = 16
                            ' Folding units use a larger scale factor, which raises every
                            ' area-derived count by half compared with the default of 20.
                            If isFoldingDoorOrWindow Then
                                minDistanceFromTopOfUNITToPrimaryOpening = 30
                            End If

                            numberOfUNITPanels = 0
                            ' numberOfUNITPanels stays 0 unless the parent windowset and its
                            ' "Number of Panels Wide" question both exist, and 0 or 1 leaves the
                            ' unit as a single width.
                            If (Not currentWindow.ParentWindowset Is Nothing) AndAlso (Not currentWindow.ParentWindowset.LayoutQuestions("Number of Panels Wide") Is Nothing) Then
                                'bi-fold doors have two panels, but only one UNIT
                                numberOfUNITPanels = CInt(currentWindow.ParentWindowset.LayoutQuestions("Number of Panels Wide").CurrentFloatValue)
                            End If

                            ' Panel sashes are used only by the special-wide and AFA branch below,
                            ' where their positions give the unequal panel widths.
                            subunitsUNIT = currentWindow.SubUnits.GetByType(SubUnitTypes.PanelSash)

                            isSpecialWide = False

                            modifyPanelWidthsDIM = currentWindow.Dimensions("Modify Panel Widths")
                            If Not modifyPanelWidthsDIM Is Nothing Then
                                ' Special-wide needs the dimension and its current answer to both
                                ' be visible, with the backend answer "Yes"; a hidden answer
                                ' counts as not special-wide.
                                If modifyPanelWidthsDIM.Visible AndAlso (Not modifyPanelWidthsDIM.CurrentAnswer Is Nothing) AndAlso (modifyPanelWidthsDIM.CurrentAnswer.Visible) AndAlso modifyPanelWidthsDIM.CurrentAnswerBackendName = "Yes" Then
                                    isSpecialWide = True
                                End If
                            End If

                            listOfUNITPanelWidths = New List(Of Single)
                            ' Panel widths are chosen by priority: French casements always split
                            ' in two halves, then measured sash widths, then an equal split by
                            ' panel count, else one full width.
                            If isInswingFrenchCasement Or isFrenchCasement Then
                                listOfUNITPanelWidths.Add(currentWindow.Width / 2)
                                listOfUNITPanelWidths.Add(currentWindow.Width / 2)
                            ElseIf (isSpecialWide Or (isSlidingDoor And answerModelUNIT = "AFA")) And subunitsUNIT.Count > 1 Then
                                For sWIDIndex As Integer = 0 To subunitsUNIT.Count - 1
                                    Dim thisUNITPanelWidth As Single = subunitsUNIT(sWIDIndex).Width

                                    If sWIDIndex = 0 Then
                                        'first panel
                                        thisUNITPanelWidth += subunitsUNIT(sWIDIndex).StartX - currentWindow.StartX
                                    Else
                                        thisUNITPanelWidth += (subunitsUNIT(sWIDIndex).StartX - subunitsUNIT(sWIDIndex - 1).EndX) / 2
                                    End If
                                    If sWIDIndex = subunitsUNIT.Count - 1 Then
                                        'last panel
                                        thisUNITPanelWidth += currentWindow.EndX - subunitsUNIT(sWIDIndex).EndX
                                    Else
                                        thisUNITPanelWidth += (subunitsUNIT(sWIDIndex + 1).StartX - subunitsUNIT(sWIDIndex).EndX) / 2
                                    End If
                                    listOfUNITPanelWidths.Add(thisUNITPanelWidth)
                                Next
                            ElseIf numberOfUNITPanels > 1 Then
                                ' An equal split, so a 90-wide unit with 3 panels yields three
                                ' entries of 30.
                                For UNITPanelsIndex As Integer = 0 To numberOfUNITPanels - 1
                                    listOfUNITPanelWidths.Add(currentWindow.Width / numberOfUNITPanels)
                                Next
                            Else
                                listOfUNITPanelWidths.Add(currentWindow.Width)
                            End If

                            height = currentWindow.Height

                            'sides that are joined to a mull get no installation clips
                            hasTopMull = False
                            hasBottomMull = False
                            hasLeftMull = False
                            hasRightMull = False
                            ' Any mull whose type is not None marks that side as joined, and that
                            ' side later gets no clip part even if a count was computed for it.
                            For Each topMull In currentWindow.TopMulls
                                If topMull.MullType <> MullTypes.None Then
                                    hasTopMull = True
                                End If
                            Next
                            For Each bottomMull In currentWindow.BottomMulls
                                If bottomMull.MullType <> MullTypes.None Then
                                    hasBottomMull = True
                                End If
                            Next
                            For Each leftMull In currentWindow.LeftMulls
                                If leftMull.MullType <> MullTypes.None Then
                                    hasLeftMull = True
                                End If
                            Next
                            For Each rightMull In currentWindow.RightMulls
                                If rightMull.MullType <> MullTypes.None Then
                                    hasRightMull = True
                                End If
                            Next

                            ' Totals are reset per frame because they are summed or assigned
                            ' across the panel loop below.
                            totalTopInstallationClipsForUNIT = 0
                            totalBottomInstallationClipsForUNIT = 0
                            totalLeftSideInstallationClipsForUNIT = 0
                            totalRightSideInstallationClipsForUNIT = 0

                            ' The panel loop is skipped only when all four sides are mulled, so
                            ' every total then stays 0 and no part is added.
                            If Not hasTopMull Or Not hasBottomMull Or Not hasLeftMull Or Not hasRightMull Then
                                For panelIndex As Integer = 0 To listOfUNITPanelWidths.Count - 1
                                    Dim thisUNITPanelWidth As Single = listOfUNITPanelWidths(panelIndex)

                                    'clear the quantity of each part so they don't pass on their values to the next width
                                    Dim topStartIFC As Single = 0
                                    Dim installationClipQuantityTopOne As Single = 0
                                    Dim bottomStartIFC As Single = 0
                                    Dim installationClipQuantityBottom As Single = 0
                                    Dim frenchCasementQuantityUse As Integer = 1

                                    'double hung and single hung
                                    If (thisUNITPanelWidth <= 48) And (Not (height < minAverageClearWidthPerPanelForClipInstallation And thisUNITPanelWidth > height)) AndAlso (isDoubleHung Or isSingleHung) AndAlso ((answerSeriesUNIT = "Traditional") Or (answerSeriesUNIT = "Sterling") Or (answerSeriesUNIT = "XL Sterling")) Then

                                        frenchCasementQuantityUse = 2

                                    End If

                                    ' Panels wider than tall move mode 1 to 3 and mode 2 to 4.
                                    ' This gives four modes: plain, hung, wide, and hung-and-wide,
                                    ' and the later Select and If tests key on these.
                                    If thisUNITPanelWidth > height Then
                                        If frenchCasementQuantityUse = 1 Then
                                            frenchCasementQuantityUse = 3
                                        Else
                                            If frenchCasementQuantityUse = 2 Then
                                                frenchCasementQuantityUse = 4
                                            End If
                                        End If
                                    End If

                                    ' Panel area divided by 144. The corner triangle below uses
                                    ' the same divisor, so the two can be subtracted from each
                                    ' other.
                                    Dim heightTimesWidth As Single = (thisUNITPanelWidth * height) / 144

                                    'formerly known as lengthTimesHeight
                                    Dim lowerLocalDimension As Single = thisUNITPanelWidth

                                    ' The triangle is sized on the shorter of width and height.
                                    If height < thisUNITPanelWidth Then
                                        lowerLocalDimension = height
                                    End If
                                    'formerly known as theDiagonal
                                    Dim hypotenuse As Single = lowerLocalDimension * Math.Sin(45 * Math.PI / 180)
                                    'calculate fixed shape area of corner triangle
                                    Dim cornerTriangleArea As Single = hypotenuse * hypotenuse / 2 / 144

                                    Dim cornerTriangleCount As Single = 0
                                    Dim itRemainingSpace As Single = 0
                                    ' Splits the area into a head/sill share (cornerTriangleCount)
                                    ' and a side share (itRemainingSpace), depending on the mode.
                                    ' Example: mode 1 with a 36x60 panel gives 2.25 and (15 - 4.5)
                                    ' / 2 = 5.25.
                                    Select Case frenchCasementQuantityUse
                                        Case 1
                                            cornerTriangleCount = cornerTriangleArea
                                            itRemainingSpace = (heightTimesWidth - (cornerTriangleArea * 2)) / 2
                                        Case 2
                                            cornerTriangleCount = cornerTriangleArea
                                            itRemainingSpace = (heightTimesWidth - cornerTriangleArea) / 2
                                        Case 3
                                            cornerTriangleCount = (heightTimesWidth - cornerTriangleArea * 2) / 2
                                            itRemainingSpace = cornerTriangleArea
                                        Case 4
                                            cornerTriangleCount = (heightTimesWidth - cornerTriangleArea * 2) / 2
                                            itRemainingSpace = (heightTimesWidth - cornerTriangleCount) / 2
                                    End Select

                                    ' Each share times 20, over 140, gives a fractional clip
                                    ' count. The example gives 45 / 140 = 0.321 for head/sill and
                                    ' 105 / 140 = 0.75 for the sides, and the fractional parts are
                                    ' kept as remainders.
                                    Dim topAndBottomCornerTriangleLength As Single = minDistanceFromTopOfUNITToPrimaryOpening * cornerTriangleCount
                                    Dim topAndBottomCornerTriangleExtrusionCount As Single = topAndBottomCornerTriangleLength / maxDistanceFromTopOfUNITToPrimaryOpening
                                    Dim sideCornerTriangleLength As Single = minDistanceFromTopOfUNITToPrimaryOpening * itRemainingSpace
                                    Dim sideCornerTriangleExtrusionCount As Single = sideCornerTriangleLength / maxDistanceFromTopOfUNITToPrimaryOpening
                                    Dim topAndBottomExtrusionRemainder As Single = topAndBottomCornerTriangleExtrusionCount - Math.Floor(topAndBottomCornerTriangleExtrusionCount)
                                    Dim sideExtrusionRemainder As Single = sideCornerTriangleExtrusionCount - Math.Floor(sideCornerTriangleExtrusionCount)

                                    'for use with below If Statement
                                    Dim cutOperation As Boolean = True

                                    ' For narrow panels, the head/sill count is floored and its
                                    ' fraction moves to the sides (halved in modes 2 and 4). For
                                    ' short panels the side fraction moves the other way. Either
                                    ' case disables the rounding choice further down.
                                    If (thisUNITPanelWidth < minAverageClearWidthPerPanelForClipInstallation) And (height >= thisUNITPanelWidth Or frenchCasementQuantityUse = 2 Or frenchCasementQuantityUse = 4) Then
                                        topAndBottomCornerTriangleExtrusionCount = Math.Floor(topAndBottomCornerTriangleExtrusionCount)
                                        If (frenchCasementQuantityUse = 2 Or frenchCasementQuantityUse = 4) Then
                                            sideCornerTriangleExtrusionCount += topAndBottomExtrusionRemainder / 2
                                        Else
                                            sideCornerTriangleExtrusionCount += topAndBottomExtrusionRemainder
                                        End If
                                        cutOperation = False
                                    ElseIf (height < minAverageClearWidthPerPanelForClipInstallation) And Not (frenchCasementQuantityUse = 2 Or frenchCasementQuantityUse = 4) Then
                                        topAndBottomCornerTriangleExtrusionCount += sideExtrusionRemainder
                                        sideCornerTriangleExtrusionCount = Math.Floor(sideCornerTriangleExtrusionCount)
                                        cutOperation = False
                                    End If

                                    ' The flange minimum wins when ceil(width / 24) - 1 exceeds
                                    ' the floored head/sill count. Example: width 36 gives 2 - 1 =
                                    ' 1 > 0, so topStartIFC = 1.
                                    If Math.Ceiling(thisUNITPanelWidth / minFlangeLengthForClipInstallation) - 1 > Math.Floor(topAndBottomCornerTriangleExtrusionCount) Then
                                        topStartIFC = Math.Ceiling(thisUNITPanelWidth / minFlangeLengthForClipInstallation - 1)
                                    Else
                                        If cutOperation Then
                                            ' VB evaluates And before Or, so this test is true
                                            ' either for modes 2/4 with a head remainder under 0.5
                                            ' and a side remainder up to 0.75, or for modes 1/3
                                            ' with a side remainder up to 0.5. In those cases the
                                            ' count rounds down and the head fraction moves to the
                                            ' sides; otherwise it rounds up.
                                            If (topAndBottomExtrusionRemainder < 0.5) And ((frenchCasementQuantityUse = 2 Or frenchCasementQuantityUse = 4) And sideExtrusionRemainder <= 0.75) Or (frenchCasementQuantityUse = 1 Or frenchCasementQuantityUse = 3) And sideExtrusionRemainder <= 0.5 Then
                                                topStartIFC = Math.Floor(topAndBottomCornerTriangleExtrusionCount)
                                                If frenchCasementQuantityUse = 2 Or frenchCasementQuantityUse = 4 Then
                                                    sideCornerTriangleExtrusionCount += topAndBottomExtrusionRemainder / 2
                                                Else
                                                    sideCornerTriangleExtrusionCount += topAndBottomExtrusionRemainder
                                                End If
                                            Else
                                                topStartIFC = Math.Ceiling(topAndBottomCornerTriangleExtrusionCount)
                                            End If
                                        Else
                                            topStartIFC = Math.Ceiling(topAndBottomCornerTriangleExtrusionCount)
                                        End If
                                    End If

                                    ' The sides use the same minimum rule, now on height. Example:
                                    ' height 60 gives ceil(2.5) - 1 = 2 > 0.75, so bottomStartIFC
                                    ' = 2.
                                    If Math.Ceiling(height / minFlangeLengthForClipInstallation) - 1 > sideCornerTriangleExtrusionCount Then
                                        bottomStartIFC = Math.Ceiling(height / minFlangeLengthForClipInstallation) - 1
                                    Else
                                        bottomStartIFC = Math.Ceiling(sideCornerTriangleExtrusionCount)
                                    End If

                                    ' Only modes 1 and 3 give installationClipQuantityTopOne a
                                    ' value; modes 2 and 4 leave it at 0.
                                    If (frenchCasementQuantityUse = 1) Or (frenchCasementQuantityUse = 3) Then
                                        installationClipQuantityTopOne = topStartIFC
                                    End If

                                    installationClipQuantityBottom = bottomStartIFC

                                    ' Folding units, doors and units flagged by
                                    ' CC_IsWindowWithFloorSill also zero
                                    ' installationClipQuantityTopOne, and that value feeds the
                                    ' sill total.
                                    If isFoldingDoorOrWindow Then
                                        installationClipQuantityTopOne = 0
                                    Else
                                        If isDoor Or isWindowWithFlange Then
                                            installationClipQuantityTopOne = 0
                                        End If
                                    End If

                                    ' topStartIFC sums into the head total and
                                    ' installationClipQuantityTopOne into the sill total for each
                                    ' panel. The side counts are taken from the first panel (left)
                                    ' and the last panel (right), so a single panel sets both.
                                    totalTopInstallationClipsForUNIT = totalTopInstallationClipsForUNIT + topStartIFC
                                    totalBottomInstallationClipsForUNIT = totalBottomInstallationClipsForUNIT + installationClipQuantityTopOne
                                    If panelIndex = 0 Then
                                        totalLeftSideInstallationClipsForUNIT = bottomStartIFC
                                    End If
                                    If panelIndex = listOfUNITPanelWidths.Count - 1 Then
                                        totalRightSideInstallationClipsForUNIT = installationClipQuantityBottom
                                    End If
                                Next
                            End If

                            ' Only the two listed clip answers map to a lookup value; any other
                            ' answer leaves installationClipLookupValue empty.
                            installationClipLookupValue = ""
                            If answerInstallationClipsFRAME = "6 5/16"" Clips" Then
                                installationClipLookupValue = "5135810"
                            ElseIf answerInstallationClipsFRAME = "10 1/16"" Clips" Then
                                installationClipLookupValue = "5135930"
                            End If

                            installationClipDescription = answerInstallationClipsFRAME
                            ' Example: the answer "6 5/16"" Clips" becomes "6 5/16"" Installation
                            ' Clips"; text that already has "Installation" is left alone.
                            If installationClipDescription.Contains("Clips") And Not installationClipDescription.Contains("Installation") Then
                                installationClipDescription = Replace(installationClipDescription, "Clips", "Installation Clips")
                            End If

                            ' One instruction list is built per frame and each added part appends
                            ' its own "Quantity" entry to it before CreatePartByLookup gets the
                            ' list.
                            instructionsFRAME = New MultilevelBomInstructionList
                            ' A part is added per side only if its total is positive and that side
                            ' has no mull. The side suffix tells the four otherwise identical clip
                            ' parts apart.
                            If totalTopInstallationClipsForUNIT > 0 And Not hasTopMull Then
                                instructionsFRAME.Add(New MultilevelBomInstruction("Quantity", totalTopInstallationClipsForUNIT))
                                CreatePartByLookup(frameFLOW, "Hardware", "BHDMS", installationClipLookupValue, installationClipDescription & " (Head)", totalTopInstallationClipsForUNIT, "", "Installation Clip", answerProductSequenceCodeFRAME, instructionsFRAME, Nothing)
                            End If
                            If totalBottomInstallationClipsForUNIT > 0 And Not hasBottomMull Then
                                instructionsFRAME.Add(New MultilevelBomInstruction("Quantity", totalBottomInstallationClipsForUNIT))
                                CreatePartByLookup(frameFLOW, "Hardware", "BHDMS", installationClipLookupValue, installationClipDescription & " (Sill)", totalBottomInstallationClipsForUNIT, "", "Installation Clip", answerProductSequenceCodeFRAME, instructionsFRAME, Nothing)
                            End If
                            If totalLeftSideInstallationClipsForUNIT > 0 And Not hasLeftMull Then
                                instructionsFRAME.Add(New MultilevelBomInstruction("Quantity", totalLeftSideInstallationClipsForUNIT))
                                CreatePartByLookup(frameFLOW, "Hardware", "BHDMS", installationClipLookupValue, installationClipDescription & " (Left Side)", totalLeftSideInstallationClipsForUNIT, "", "Installation Clip", answerProductSequenceCodeFRAME, instructionsFRAME, Nothing)
                            End If
                            If totalRightSideInstallationClipsForUNIT > 0 And Not hasRightMull Then
                                instructionsFRAME.Add(New MultilevelBomInstruction("Quantity", totalRightSideInstallationClipsForUNIT))
                                CreatePartByLookup(frameFLOW, "Hardware", "BHDMS", installationClipLookupValue, installationClipDescription & " (Right Side)", totalRightSideInstallationClipsForUNIT, "", "Installation Clip", answerProductSequenceCodeFRAME, instructionsFRAME, Nothing)
                            End If
                        End If
                    Next
                End If
            Next
        Next currentWindow
    End Sub

    ''' <summary>
    ''' Uses only the first window of Common. It acts only when that window is the first member of
    ''' its sub-mull group, so a mulled group is handled once.
    ''' </summary>
    Private Sub WoodAddVivanteInstallationClips(ByVal Common As AVSACommon)
        Dim subassemblyUNITObject As MultilevelBom
        Dim instructionsUNIT As MultilevelBomInstructionList
        Dim thisSubMullGroup As MullHelpers.SubMullGroup = MullHelpers.GetSMGFromWindow(Common.Windows(0))

        ' The test is reference identity (Is), not value equality.
        If (thisSubMullGroup.WIDs(0) Is Common.Windows(0)) = False Then Exit Sub

        ' Other series leave this routine without adding anything.
        If Common.Windows(0).SeriesName = "Vivante Windows and Doors" Then
            subassemblyUNITObject = New MultilevelBom("Exterior Casing/Accessories", 1.0F)
            ' The quantity comes entirely from the "VivanteInstallationClipQty" custom value, and
            ' a result of 0 or less adds no part.
            Dim totalBottomInstallationClipsForUNIT As Single = CSSharedFunctions.CustomValue("VivanteInstallationClipQty", Common, Common.Windows(0))
            Dim listName As String = "14gaClip"
            Dim lookupValue As String = "L Bracket Frame Clip"
            instructionsUNIT = New MultilevelBomInstructionList
            If totalBottomInstallationClipsForUNIT > 0 Then
                instructionsUNIT.Add(New MultilevelBomInstruction("Quantity", totalBottomInstallationClipsForUNIT))
                CreatePartByLookup(subassemblyUNITObject, "Hardware", "BHDMS", listName, lookupValue, totalBottomInstallationClipsForUNIT, "", "Installation Clip", "", instructionsUNIT, Nothing)
            End If
        End If
    End Sub

#End Region

End Class
