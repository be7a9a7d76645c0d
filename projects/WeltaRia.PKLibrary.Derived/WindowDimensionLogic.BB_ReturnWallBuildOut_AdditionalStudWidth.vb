' Computes dimension values for windows and windowsets and writes them back: a fixed buildout
' allowance for BB walls, panel positions and slab widths for multi-panel patio and slider units,
' roof pitch and mull height resets, and the radius-DLO checks that keep an eyebrow's radius,
' short side and bounding box consistent. Panel logic walks the PNL sub-units of the nearest UNT
' parent in list order, so each panel's StartX depends on the panel placed before it. Radius-DLO
' validation first copies windowset-level "Overall" answers down to the windows, then picks a rule
' set by DLO shape. The eyebrow routine either writes a matching radius and short-side pair back
' to the windowset or restores the changed dimension to its old value. A changed panel width is
' set directly on the source window and recorded through TrackDimensionChange on every other
' panel.
Imports System.Runtime.InteropServices
Partial Public Class WindowDimensionLogic
    Inherits WeltaRia.PKLibrary.NonCS_DimensionLogic

#Region "Local Variables"


#End Region 'Local variables

#Region "Methods"

#Region "BB"

    ''' <summary>
    ''' Returns the width to add to the stud width to get the total wall buildout
    ''' </summary>
    ''' <param name="windowset"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function BB_ReturnWallBuildOut_AdditionalStudWidth(ByRef windowset As AWindowset) As Single
        ' Stays 0 for an empty windowset, for a walk-out at 90 degrees, for Latitude at 90
        ' degrees, for a deflection other than 90 that is not a walk-out, and for any series name
        ' not listed below.
        Dim dblAdditionalWidth As Single = 0

        ' The series is read from the first window only, so every window in the set is treated as
        ' that series.
        If windowset.Windows.Count > 0 Then
            Dim strWindowsetSeries As String = windowset.Windows.Item(0).SeriesName
            Dim sngDeflection As Single = CommonConstants.BB_GetAngleofDeflection(windowset, False)
            ' The walk-out-at-90 case has to be tested before the plain 90 case; otherwise a
            ' walk-out would pick up the series allowance. For example, Heritage at 90 degrees
            ' without clad pro gives 1.375, but the same set as a walk-out gives 0.
            If BB_ReturnIsWalkOut(windowset) And sngDeflection = 90 Then
                'Exit.  Dimension is not visible in this situation.
            ElseIf sngDeflection = 90 Then
                ' Names are matched exactly and case-sensitively, so a series string with
                ' different spelling or spacing falls through and leaves 0.
                Select Case strWindowsetSeries
                    Case "Heritage Series"
                        If BB_ReturnIsCladPro(windowset) Then
                            dblAdditionalWidth = 0.75  '3/4"
                        Else
                            dblAdditionalWidth = 1.375 '1-3/8"
                        End If
                    Case "Classic Series"
                        dblAdditionalWidth = 0.75  '3/4"
                    Case "Ultra Series"
                        dblAdditionalWidth = 1.375  '1-3/8"
                    Case "Latitude Series"
                        'Exit.  Dimension is not visible in this situation.
                End Select
            ElseIf BB_ReturnIsWalkOut(windowset) Then
                ' At any deflection other than 90, a walk-out gets the same 1.5 for each of the
                ' four named series.
                Select Case strWindowsetSeries
                    Case "Heritage Series"
                        dblAdditionalWidth = 1.5  '1-1/2"
                    Case "Classic Series"
                        dblAdditionalWidth = 1.5  '1-1/2"
                    Case "Ultra Series"
                        dblAdditionalWidth = 1.5  '1-1/2"
                    Case "Latitude Series"
                        dblAdditionalWidth = 1.5  '1-1/2"
                End Select
            End If
        End If

        Return dblAdditionalWidth
    End Function

    ''' <summary>
    ''' This method returns the width of the cladding around the window.
    ''' </summary>
    ''' <returns>Single</returns>
    ''' <remarks></remarks>
    Private Function BB_ReturnSidingThickness() As Single

        ' A constant 1/2 inch, whatever the window or windowset.
        Return 0.5 ' 1/2"

    End Function
    Private Function BB_ReturnTypicalROtoBSOffset() As Single
        ' A constant 1/4 inch, whatever the product.
        Return 0.25 ' 1/4 is typical for most products
    End Function
#End Region 'BB

    ''' <summary>
    ''' This method gets the Stile and Rail Panel Adjustment amount to determine panel arrangement width.
    ''' </summary>
    ''' <param name="SourceWindow"></param>
    ''' <remarks></remarks>
    Public Sub UpdateStileAndRailPanelDimensions(ByVal SourceWindow As WeltaRia.AWindow)

        ' Get the Line adjustment from the panel arrangement data and make the appropriate line width adjustment.
        If SourceWindow Is Nothing Then Return

        ' Both sides are lowered, so any product type whose name contains the PAT_SRL name runs
        ' this, not just an exact match.
        If SourceWindow.ProductType.ToString.ToLower.Contains(ProductTypes.PAT_SRL.ToString.ToLower) Then

            ' Panels are handled as siblings under the nearest UNT parent, so the source window's
            ' own panel and every other panel of the unit are recalculated together.
            Dim PanelParentWindow As AWindow = GetParentWindow(SourceWindow, SubUnitTypes.UNT)

            ' A UNT parent has to have both sides above the 0.0000125 tolerance before panels are
            ' laid out; a parent of any other sub-unit type goes ahead whatever its size.
            If ((PanelParentWindow.Height > 0.0000125 AndAlso PanelParentWindow.Width > 0.0000125) Or PanelParentWindow.SubUnitType <> SubUnitTypes.UNT) Then

                Dim SubPanels As WindowList = PanelParentWindow.SubUnits.GetByType(SubUnitTypes.PNL)
                ' Panels are processed in list order, and that order is needed because each
                ' panel's StartX is taken from the previous panel's EndX, which was already set
                ' earlier in this loop.
                For Panelindex As Integer = 0 To SubPanels.Count - 1
                    Dim CurrentWindow As AWindow = SubPanels.Item(Panelindex)

                    ' The first panel keeps its own StartX; only later panels are moved.
                    If Panelindex > 0 Then
                        Dim previousPanel As AWindow = SubPanels.Item(Panelindex - 1)
                        Dim SubPanelOffsets As Single = 0

                        '2011-03-30
                        'Corner out applications for multi-panel patio doors use to be treated like a frame size single door
                        'in that panels would be placed adjacent to each other.  Now customers want them to all shift over 
                        'the same amount to create one large window behind the door that has the same perimeter as a rectangle.
                        'Therefore, for Stile and Rail Panels start placement overlaps for all, both corner out and adjacent.
                        If IsStileAndRailOverlapProduct(SourceWindow) Then
                            'All stile and rail products should overlap regardless of the PKs 
                            SubPanelOffsets = GetStileAndRailPanelOverlap(LibraryObject, previousPanel)
                        Else
                            'All other strip window products calculate overlap use the PanelArrangement object and LibCadInterlockPanels variable
                            Dim LibCadInterlockPanels As Double()
                            ' The library returns one interlock width for each gap between panels;
                            ' entry Panelindex-1 belongs to the gap before the current panel.
                            LibCadInterlockPanels = LibraryObject.RunPKLibraryClassFunction(1009, "WindowQuestionFiltering_PanelStyle", "GetInterlockWidths", PanelParentWindow)

                            ' Guards the lookup when the library returns fewer widths than panels;
                            ' a missing entry leaves the offset at 0, so the panel starts exactly
                            ' at the previous panel's end.
                            If (Panelindex <= LibCadInterlockPanels.Length) Then
                                ' The width is negated so that the subtraction below adds it. For
                                ' example, a previous EndX of 36 with an interlock of 2 gives an
                                ' offset of -2 and a StartX of 38.
                                SubPanelOffsets = LibCadInterlockPanels(Panelindex - 1) * -1
                            End If
                        End If

                        ' For stile-and-rail overlap products the offset is a positive overlap, so
                        ' the panel starts before the previous panel ends.
                        CurrentWindow.StartX = previousPanel.EndX - SubPanelOffsets

                    End If

                    'Adjust the PanelOperation Call Width.
                    If PanelParentWindow.BaseProductType = ProductTypes.PAT_FLH Then

                        ' Flush units take one shared width from the parent's "Individual Panel
                        ' Width" and copy it into every panel's Width.
                        Dim IndividualPanelWidthDimension As Dimension = PanelParentWindow.Dimensions("Individual Panel Width")

                        If Not IndividualPanelWidthDimension Is Nothing Then

                            ' Compares within a tolerance so that float noise does not cause a
                            ' needless write.
                            If Not CommonConstants.SinglesAreEqual(CurrentWindow.Width, IndividualPanelWidthDimension.Value) Then
                                CurrentWindow.Width = IndividualPanelWidthDimension.Value
                            End If

                        End If

                    ElseIf PanelParentWindow.BaseProductType = ProductTypes.PAT_SLB Then
                        ' Slab width is read per panel and changed only when that dimension is
                        ' present and visible.
                        Dim NominalPanelWidthDimension As Dimension = CurrentWindow.Dimensions("Slab Width")

                        If Not NominalPanelWidthDimension Is Nothing AndAlso NominalPanelWidthDimension.Visible Then

                            Dim TotalSRLockWidthOffsets As Single = 0
                            Dim CalculatedPanelWidth As Single = -1

                            'FrameToPanelOffsets contains the Face to Fin or Frame to Panel offsets.
                            Dim FrameToPanelOffsets As OffsetSettings = LibraryObject.RunPKLibraryClassFunction(1009, "WindowQuestionFiltering_PanelStyle", "GetFrameToPanelOffsets", PanelParentWindow)
                            ' Starts with the usable width: the parent width less the
                            ' frame-to-panel offsets on both sides.
                            TotalSRLockWidthOffsets = TotalSRLockWidthOffsets - FrameToPanelOffsets.LeftSideOffset
                            TotalSRLockWidthOffsets = TotalSRLockWidthOffsets - FrameToPanelOffsets.RightSideOffset

                            ' Adds the overlap of every panel except the last, since n panels have
                            ' only n-1 meeting points.
                            For intPanel As Integer = 0 To SubPanels.Count - 1
                                If intPanel <> SubPanels.Count - 1 Then
                                    TotalSRLockWidthOffsets = TotalSRLockWidthOffsets + GetStileAndRailPanelOverlap(LibraryObject, SubPanels.Item(intPanel))
                                End If
                            Next


                            ' Stacking Hinge only needs the old width calc
                            If GetQuestionCurrentBackEndValue(PanelParentWindow, "Unit", "Hinging", True, "") = "AFA" Then
                                If Panelindex = 1 Then
                                    ' AFA hinging splits the width unevenly: panel index 1 gets
                                    ' half minus 2 and every other panel gets a quarter plus 1.
                                    ' With an adjusted width of 100, that gives 48 and 26.
                                    CalculatedPanelWidth = (PanelParentWindow.Width + TotalSRLockWidthOffsets) / 2 - 2
                                Else
                                    CalculatedPanelWidth = (PanelParentWindow.Width + TotalSRLockWidthOffsets) / 4 + 1
                                End If
                            Else
                                ' Even split otherwise. For example, a width of 100 with side
                                ' offsets of 1 and 1 and three panels overlapping by 2 at each of
                                ' the two joins gives (100 - 2 + 4) / 3 = 34.
                                CalculatedPanelWidth = (PanelParentWindow.Width + TotalSRLockWidthOffsets) / SubPanels.Count
                            End If

                            If Not CommonConstants.SinglesAreEqual(NominalPanelWidthDimension.Value, CalculatedPanelWidth) Then
                                ' The panel that triggered the update gets its value set directly;
                                ' sibling panels go through TrackDimensionChange so the change is
                                ' recorded against them.
                                If SourceWindow Is CurrentWindow Then
                                    NominalPanelWidthDimension.Value = CalculatedPanelWidth
                                Else
                                    CurrentWindow.TrackDimensionChange(NominalPanelWidthDimension, CalculatedPanelWidth)
                                End If
                            End If


                        End If
                    ElseIf PanelParentWindow.BaseProductType = ProductTypes.PAT_SRL Then
                        ' A single-panel slider has no slab width to share out, so it is skipped.
                        If SubPanels.Count > 1 Then
                            Dim NominalPanelWidthDimension As Dimension = CurrentWindow.Dimensions.Item("Slab Width")

                            If Not NominalPanelWidthDimension Is Nothing AndAlso NominalPanelWidthDimension.Visible Then

                                'Start logic to find value for Slab width of multiletch unit (slider door or window)

                                'Get the Opeartion Type of the unit
                                Dim sngOperaion As String = GetQuestionCurrentBackEndValue(PanelParentWindow, "Unit", "Operation", True, "")

                                'Get Hinging
                                Dim sngHinging As String = GetQuestionCurrentBackEndValue(PanelParentWindow, "Unit", "Hinging", True, "")

                                'Determine if unit is vista luxe
                                Dim blnIsVistaLuxe As Boolean = CC_IsVistaLuxe(PanelParentWindow)
                                Dim blnIsExteriorDoor As Boolean = CC_IsExteriorDoor(PanelParentWindow)
                                ' Only exterior doors get a recalculated slab width; other SRL
                                ' units keep their existing value.
                                If blnIsExteriorDoor = True Then

                                    Dim TotalSRLockWidthOffsets As Single = 0

                                    'FrameToPanelOffsets contains the Face to Fin or Frame to Panel offsets.
                                    Dim FrameToPanelOffsets As OffsetSettings = LibraryObject.RunPKLibraryClassFunction(1009, "WindowQuestionFiltering_PanelStyle", "GetFrameToPanelOffsets", PanelParentWindow)
                                    ' The usable width is the parent width less both
                                    ' frame-to-panel offsets and every interlock width.
                                    TotalSRLockWidthOffsets = TotalSRLockWidthOffsets - FrameToPanelOffsets.LeftSideOffset
                                    TotalSRLockWidthOffsets = TotalSRLockWidthOffsets - FrameToPanelOffsets.RightSideOffset

                                    'InterlockWidths contains the Interlock size for Interlocking Rail offsets.
                                    Dim InterlockWidths As Double() = LibraryObject.RunPKLibraryClassFunction(1009, "WindowQuestionFiltering_PanelStyle", "GetInterlockWidths", PanelParentWindow)
                                    For Each intInterlockPanelDifferences As Double In InterlockWidths
                                        TotalSRLockWidthOffsets = TotalSRLockWidthOffsets - intInterlockPanelDifferences
                                    Next

                                    Dim TotalOverlap As Single = 0
                                    Dim OverlapsBeforeThisPanel As Single = 0

                                    ' Each panel contributes the offset of its first "Left Stile"
                                    ' and first "Right Stile" sub-unit; a panel with no such stile
                                    ' adds 0 for that side.
                                    For currentPanelIndex As Integer = 0 To SubPanels.Count - 1
                                        Dim intStileOverlap As Single = 0
                                        For Each objLeftStile As Window In CommonConstants.FindSubUnits(SubPanels(currentPanelIndex), "Left Stile")
                                            intStileOverlap = GetSRLockStileOffset(objLeftStile, True)
                                            Exit For
                                        Next
                                        Dim intStileOverlap2 As Single = 0
                                        For Each objRightStile As Window In CommonConstants.FindSubUnits(SubPanels(currentPanelIndex), "Right Stile")
                                            intStileOverlap2 = GetSRLockStileOffset(objRightStile, True)
                                            Exit For
                                        Next

                                        If SubPanels.Item(currentPanelIndex) Is CurrentWindow Then
                                            ' This keeps only the current panel's own left and
                                            ' right stile offsets, which are added back to the
                                            ' even share below.
                                            OverlapsBeforeThisPanel = intStileOverlap + intStileOverlap2
                                        End If
                                        TotalOverlap += intStileOverlap + intStileOverlap2
                                    Next

                                    ' The total stile offset is spread evenly across the panels
                                    ' and the current panel's own offset is added back, so panels
                                    ' with larger stile offsets get wider slabs. For example, a
                                    ' width of 120, side offsets of 1 and 1, one interlock of 2
                                    ' and two panels with stile offsets of 1 and 1 each give 116 /
                                    ' 2 - 2 + 2 = 58.
                                    Dim OverlapPerPanel As Single = -(TotalOverlap / SubPanels.Count)
                                    OverlapPerPanel = OverlapPerPanel + OverlapsBeforeThisPanel

                                    Dim calculatedSlabWidth As Single = (PanelParentWindow.Width + TotalSRLockWidthOffsets) / SubPanels.Count + OverlapPerPanel

                                    Dim modifyPanelWidths As Dimension = PanelParentWindow.Dimensions.Item("Modify Panel Widths")
                                    ' The override applies only when "Modify Panel Widths" is
                                    ' present, visible and answered "Yes"; otherwise the even
                                    ' split above stands.
                                    If modifyPanelWidths IsNot Nothing AndAlso modifyPanelWidths.Visible AndAlso modifyPanelWidths.CurrentAnswer IsNot Nothing AndAlso modifyPanelWidths.CurrentAnswer.Visible Then
                                        If modifyPanelWidths.CurrentAnswerBackendName = "Yes" Then
                                            Dim callWidthCount As Integer = 0
                                            Dim nominalWidthCount As Integer = 0
                                            Dim totalNominalWidth As Single = 0
                                            Dim curPanelNominalWidth As Single = 0
                                            ' Sorts the panels into two groups: those whose
                                            ' visible call width is answered "Calculate"
                                            ' (nominalWidthCount) and those with a visible
                                            ' positive "Nominal Panel Width" (callWidthCount, with
                                            ' their widths summed). A panel with a hidden call
                                            ' width falls into neither group.
                                            For RSIndex As Integer = 0 To SubPanels.Count - 1
                                                Dim currentCallWidth As Dimension = SubPanels(RSIndex).Dimensions.Item("Nominal Panel Call Width")
                                                Dim currentNominalWidth As Dimension = SubPanels(RSIndex).Dimensions.Item("Nominal Panel Width")
                                                If currentCallWidth.Visible AndAlso currentCallWidth.CurrentAnswer IsNot Nothing AndAlso currentCallWidth.CurrentAnswer.Visible Then
                                                    If currentCallWidth.CurrentAnswerBackendName = "Calculate" Then
                                                        nominalWidthCount += 1
                                                        Continue For
                                                    End If

                                                    If currentNominalWidth IsNot Nothing AndAlso currentNominalWidth.Visible AndAlso currentNominalWidth.Value > 0 Then
                                                        callWidthCount += 1
                                                        totalNominalWidth += currentNominalWidth.Value
                                                        If SubPanels.Item(RSIndex) Is CurrentWindow Then
                                                            curPanelNominalWidth = currentNominalWidth.Value
                                                        End If
                                                    End If

                                                    Continue For

                                                End If

                                            Next
                                            ' Overrides only when every panel falls into one of
                                            ' the two groups and at least one is left to
                                            ' calculate; if every panel is fixed, the even split
                                            ' is kept.
                                            If (callWidthCount + nominalWidthCount) = SubPanels.Count And nominalWidthCount > 0 Then
                                                If curPanelNominalWidth > 0 Then
                                                    ' A panel with a fixed nominal width uses that width
                                                    ' plus its own stile offsets.
                                                    calculatedSlabWidth = curPanelNominalWidth + OverlapsBeforeThisPanel
                                                Else
                                                    ' The panels left to calculate share what remains
                                                    ' after the fixed widths and all stile offsets. For
                                                    ' example, 116 usable, one fixed panel of 50, total
                                                    ' offsets of 4 and one panel to calculate gives 62.
                                                    calculatedSlabWidth = (PanelParentWindow.Width + TotalSRLockWidthOffsets - totalNominalWidth - TotalOverlap) / nominalWidthCount
                                                    Dim curIndNominalWidth As Dimension = CurrentWindow.Dimensions.Item("Nominal Panel Width")
                                                    If curIndNominalWidth IsNot Nothing Then
                                                        ' The calculated share is stored as the panel's
                                                        ' nominal width before the panel's own stile offsets
                                                        ' are added to the slab width.
                                                        curIndNominalWidth.Value = calculatedSlabWidth
                                                    End If
                                                    calculatedSlabWidth = calculatedSlabWidth + OverlapsBeforeThisPanel
                                                End If
                                            End If
                                        End If

                                    End If

                                    ' Write-back follows the same rule as the slab branch: direct
                                    ' for the source panel, tracked for its siblings.
                                    If Not CommonConstants.SinglesAreEqual(NominalPanelWidthDimension.Value, calculatedSlabWidth) Then
                                        If SourceWindow Is CurrentWindow Then
                                            NominalPanelWidthDimension.Value = calculatedSlabWidth
                                        Else
                                            CurrentWindow.TrackDimensionChange(NominalPanelWidthDimension, calculatedSlabWidth)
                                        End If
                                    End If

                                End If 'exterior door
                            End If 'multi-panel slab width/call width dimension

                        End If 'more than 1 panel
                    End If
                Next
            End If
        End If

    End Sub

    ''' <summary>
    ''' Sets the Roof Pitch Rise and Run to nothing
    ''' </summary>
    ''' <param name="SourceWindowset"></param>
    ''' <remarks></remarks>
    Public Sub ResetRoofPitchDimensions(ByVal SourceWindowset As AWindowset)

        ' Does nothing unless "Roof Pitch Entry" is answered "Yes"; any other answer, or a missing
        ' dimension, leaves rise and run alone.
        If Not SourceWindowset Is Nothing Then
            Dim RoofPitchEntry As Dimension = SourceWindowset.Dimensions.Item("Roof Pitch Entry")

            If Not RoofPitchEntry Is Nothing Then

                If RoofPitchEntry.CurrentAnswerBackendName = "Yes" Then
                    Dim curAnswer As Answer
                    Dim pitchRise As Dimension = SourceWindowset.Dimensions.Item("Roof Pitch Rise")
                    If pitchRise IsNot Nothing Then
                        ' Rise and run are cleared before the entry is switched to "No", so no
                        ' rise or run value is left behind once entry is off.
                        pitchRise.ClearAnswer()
                    End If
                    Dim pitchRun As Dimension = SourceWindowset.Dimensions.Item("Roof Pitch Run")
                    If pitchRun IsNot Nothing Then
                        pitchRun.ClearAnswer()
                    End If
                    curAnswer = RoofPitchEntry.Answers.Item("No")
                    If curAnswer IsNot Nothing Then
                        ' Uses TrackDimensionChange so the switch to "No" is recorded on the
                        ' windowset; if there is no "No" answer, the entry stays "Yes" even though
                        ' rise and run are cleared.
                        SourceWindowset.TrackDimensionChange(RoofPitchEntry, curAnswer)
                    End If

                End If

            End If
        End If

    End Sub

    ''' <summary>
    ''' Returns whether the mull height needs to be reset
    ''' </summary>
    ''' <param name="SourceWindowset"></param>
    ''' <remarks></remarks>
    Public Function WindowsetNeedsMullHeightReset(ByRef SourceWindowset As AWindowset) As Boolean
        Dim MullHeightShouldBeCleared As Boolean = False
        If Not SourceWindowset Is Nothing Then

            ' A NumberWide of 0 also counts as even here, but it still needs a window to reach the
            ' call-dimension check.
            If SourceWindowset.NumberWide Mod 2 = 0 Then ' Checks for even number 
                ' Trapezoid general shapes never need the reset; only the first window's call
                ' dimensions are checked.
                If SharedLibrary.GetGeneralShape(SourceWindowset.Shape) <> GeneralShapeTypes.TRP AndAlso SourceWindowset.Windows.Count > 0 Then
                    Dim CallHeightDim As Dimension = SourceWindowset.Windows.Item(0).Dimensions.Item("Call Height")
                    Dim CallWidthDim As Dimension = SourceWindowset.Windows.Item(0).Dimensions.Item("Call Width")


                    ' True only when the first window has both "Call Height" and "Call Width" and
                    ' both are visible.
                    MullHeightShouldBeCleared = CallHeightDim IsNot Nothing AndAlso CallWidthDim IsNot Nothing AndAlso CallHeightDim.Visible AndAlso CallWidthDim.Visible
                End If

            End If
        End If


        Return MullHeightShouldBeCleared
    End Function

    ''' <summary>
    ''' Set mull height to window call height
    ''' </summary>
    ''' <param name="SourceMull"></param>
    ''' <param name="SourceWindow"></param>
    ''' <remarks></remarks>
    Public Sub ResetMullHeightToWindowHeight(ByVal SourceMull As Mull, ByVal SourceWindow As AWindow)
        If Not SourceMull Is Nothing AndAlso Not SourceWindow Is Nothing Then
            ' Copies the window's Height as it stands; nothing else on the mull is changed.
            SourceMull.Height = SourceWindow.Height

        End If
    End Sub

#Region "Validate DLO Radius dimensions"

    ''' <summary>
    ''' Private sub that performs the logic to ensure that a valid radius dlo is windowset.  This method is called after any dimension has changed on a
    ''' windowset and it first determines if that windowset is a radius dlo.  If not then exit sub. If yes then run the logic that determines if the
    ''' windowset is valid or not.  if valid then set newDimension to OldDimensions value to restrict user from changing the value to something prohibited.
    '''  8-1-07 page 12 and 13 of "compiledspecs.rtf" specify this listing of rules
    ''' </summary>
    ''' <param name="newDimension"></param>
    ''' <param name="OldDimension"></param>
    ''' <param name="SourceWindowset"></param>
    ''' <remarks></remarks>
    Private Sub ValidateDLORadiusDimensions(ByVal newDimension As Dimension, ByVal OldDimension As Dimension, ByVal SourceWindowset As AWindowset)
        ' Windowsets that are not radius DLO, and calls missing either dimension, return without
        ' any change.
        If Not SourceWindowset Is Nothing AndAlso WindowsetIsRadiusDLO(SourceWindowset) Then
            If Not newDimension Is Nothing AndAlso Not OldDimension Is Nothing Then


                'Set collection of dimensions to the property-bag that need to be processed
                Dim list As DimensionList = Nothing
                ' The list is kept in the windowset's property bag under a fixed key, so it lasts
                ' between calls and grows by one entry for each frame width or height change.
                list = SharedLibrary.GetPropertyBagItem(SourceWindowset, "RadiusDLODimensionChangedList")
                If list Is Nothing Then list = New DimensionList
                If Not list Is Nothing Then
                    'Exclude these two dimensions from being processed for this when user selecting these values , and starting these dimension come from other logic.
                    Select Case newDimension.BackendName
                        ' Frame width and height changes are only recorded in the list and then
                        ' leave, so none of the radius syncing or shape rules below run for them
                        ' here.
                        Case "Overall Frame Width", "Overall Frame Height"
                            list.Add(newDimension)
                            SharedLibrary.SetPropertyBagItem(SourceWindowset, "RadiusDLODimensionChangedList", list)
                            Exit Sub
                    End Select
                End If

                Dim DLOShortSide As Dimension = Nothing

                Select Case newDimension.BackendName
                    Case "Overall Radius Type"
                        Dim overallRadiusTypeDim As Dimension = Nothing
                        Dim OBFACEAns As Answer = Nothing
                        ' Copies the new radius type to the windows first, then forces the facing
                        ' dimension to its OB answer and copies that too, so a change of radius
                        ' type always resets facing to OB.
                        SyncDimension(newDimension, SourceWindowset)
                        overallRadiusTypeDim = SourceWindowset.Dimensions.Item("Overall DLO Radius Facing")
                        If overallRadiusTypeDim IsNot Nothing Then
                            OBFACEAns = overallRadiusTypeDim.Answers.Item(FacingTypes.OB.ToString)
                            If OBFACEAns IsNot Nothing Then
                                overallRadiusTypeDim.CurrentAnswer = OBFACEAns
                            End If
                            SyncDimension(overallRadiusTypeDim, SourceWindowset)
                        End If

                    Case "Overall DLO Radius Facing"

                        ' A facing change is only copied to the windows; the shape rules below
                        ' still run for it.
                        SyncDimension(newDimension, SourceWindowset)

                End Select

                ' Then proceed to check for shape-specific rules
                Select Case WindowsetDLOShape(SourceWindowset)
                    ' Perform eyebrow rules
                    Case WindowTypes.EYEBROW
                        ' The eyebrow rules may restore newDimension to OldDimension's value when
                        ' the new value gives an impossible arc.
                        EyebrowRadiusDLODimensionChangeLogic(newDimension, OldDimension, SourceWindowset)

                        ' Perform quarter-eyebrow rules
                    Case WindowTypes.QTREYEBROW
                        QuarterEyebrowRadiusDLODimensionChangeLogic(newDimension, OldDimension, SourceWindowset)

                End Select

            End If
        End If
    End Sub

    ''' <summary>
    ''' Common private method that the individual radius dlo windowsets call to have the Single Value of Radius synced.
    ''' </summary>
    ''' <param name="SourceDimension"></param>
    ''' <param name="SourceWindowset"></param>
    ''' <remarks></remarks>
    Private Sub SyncDimension(ByVal SourceDimension As Dimension, ByVal SourceWindowset As AWindowset, Optional ByVal TargetWindow As AWindow = Nothing)
        If Not SourceDimension Is Nothing AndAlso Not SourceWindowset Is Nothing Then


            If TargetWindow Is Nothing Then


                ' With no target window, recurses once for each window in the set, and each of
                ' those calls may descend further into sub-units.
                For Each objWindow As AWindow In SourceWindowset.Windows

                    SyncDimension(SourceDimension, SourceWindowset, objWindow)

                Next

            Else
                ' Only dimensions whose name contains "Overall " and that have an answer are
                ' copied; others are ignored at every level.
                If SourceDimension.BackendName.Contains("Overall ") AndAlso Not SourceDimension.CurrentAnswer Is Nothing Then

                    Dim curDim As Dimension = Nothing
                    Dim newAns As Answer = Nothing

                    ' The window-level name drops "Overall ", so "Overall Radius Type" is matched
                    ' to "Radius Type" on each window.
                    curDim = TargetWindow.Dimensions(Replace(SourceDimension.BackendName, "Overall ", ""))

                    If Not curDim Is Nothing Then
                        ' The answer is matched by backend name; if the window's dimension has no
                        ' such answer, nothing is set and its sub-units are not searched.
                        newAns = curDim.Answers(SourceDimension.CurrentAnswer.BackendName)
                        If Not newAns Is Nothing Then
                            curDim.CurrentAnswer = newAns
                            Exit Sub
                        End If
                    Else
                        ' When a window lacks the dimension, its sub-units are searched
                        ' recursively so that nested units still get the answer.
                        For Each objChildWindow As AWindow In TargetWindow.SubUnits
                            SyncDimension(SourceDimension, SourceWindowset, objChildWindow)
                        Next
                    End If

                End If
            End If
        End If
    End Sub


    ''' <summary>
    ''' Private logic to perform on a radius windowset dimension change for eyebrow window shape.  Sets newDimension value to OldDimension if the new value does not meet requirements.
    ''' </summary>
    ''' <param name="NewDimension"></param>
    ''' <param name="oldDimension"></param>
    ''' <param name="sourceWindowset"></param>
    ''' <remarks></remarks>
    Private Sub EyebrowRadiusDLODimensionChangeLogic(ByVal NewDimension As Dimension, ByVal oldDimension As Dimension, ByVal sourceWindowset As AWindowset)
        ' The arc math below treats the short side's complement as the arc's rise s over a
        ' half-width c = SharedDLOWidth / 2, with radius R = (s^2 + c^2) / (2s). For example, a
        ' DLO width of 48 (c = 24) and s = 12 give R = (144 + 576) / 24 = 30; the reverse gives s
        ' = 30 - sqrt(900 - 576) = 12. With an overall height of 30, the short side is 30 - 12 =
        ' 18.
        Dim DLOradiusParams As RadiusDLOBoundingBoxProperties
        Dim overallHeight As Single = 0
        Dim overallRadius As Single = 0
        Dim overallShortSide As Single = 0
        Dim tempCalculatedShortSide As Single = 0
        Dim tempShortSide As Dimension = Nothing
        ' Every comparison through NumberComparisons allows a difference of 0.0000125 before
        ' counting values as unequal.
        Dim tolerance As New ToleranceNumberComparison(0.0000125)
        Dim overallShortSideIsDirectlyChanged As Boolean = False
        ' Reset values
        ' Based upon the DLO Width and radius, determine the appropriate values for shortSide & overallHeight and ValidateRadiusDLODimensionChange

        ' Get the DLO Width to which the short side is measured to and the overall height ( will be applied back to newAnswer)
        GetBoundingBoxForRadiusDLO(sourceWindowset, DLOradiusParams)
        ' When the bounding box cannot be found, nothing is checked or written.
        If Not DLOradiusParams Is Nothing Then

            overallHeight = DLOradiusParams.OverallHeight
            Select Case NewDimension.BackendName
                Case "Overall DLO Short Side"
                    overallShortSideIsDirectlyChanged = True
                    overallShortSide = NewDimension.Value
                    ' A shared DLO width of 0 or less leaves the rise at 0, which the checks below
                    ' always reject, so the change is restored.
                    If DLOradiusParams.SharedDLOWidth > 0 Then
                        tempCalculatedShortSide = overallHeight - NewDimension.Value
                    End If

                    ' A radius is derived only when the rise is positive and no more than half the
                    ' width; a larger rise would be more than a half circle.
                    If CSSharedFunctions.NumberComparisons.LE(tempCalculatedShortSide, DLOradiusParams.SharedDLOWidth / 2, tolerance) AndAlso tempCalculatedShortSide > 0 Then
                        overallRadius = (tempCalculatedShortSide ^ 2 + (DLOradiusParams.SharedDLOWidth / 2) ^ 2) / (tempCalculatedShortSide * 2)
                    End If

                Case "Overall DLO Radius"
                    overallShortSideIsDirectlyChanged = True
                    overallRadius = NewDimension.Value

                    ' The rise is derived from the new radius; the next check rejects any radius
                    ' not larger than the half-width, since that arc cannot span the DLO width.
                    tempCalculatedShortSide = overallRadius - Math.Sqrt(overallRadius ^ 2 - (DLOradiusParams.SharedDLOWidth / 2) ^ 2)

                    If CSSharedFunctions.NumberComparisons.GE((DLOradiusParams.SharedDLOWidth / 2), overallRadius, tolerance) Then
                        ' Restores the old radius at once, but control still passes to the range
                        ' checks below, which can restore it a second time.
                        NewDimension.Value = oldDimension.Value

                    ElseIf DLOradiusParams.SharedDLOWidth > 0 AndAlso CSSharedFunctions.NumberComparisons.GT(overallHeight, tempCalculatedShortSide, tolerance) Then
                        overallShortSide = overallHeight - tempCalculatedShortSide

                    End If

                ' This case does not set overallShortSideIsDirectlyChanged, so it skips the range
                ' checks and only writes back a positive rise and radius.
                Case "Overall Frame Width"
                    'Store the old short side
                    tempShortSide = sourceWindowset.Dimensions.Item("Overall DLO Short Side")

                    If Not tempShortSide Is Nothing Then
                        overallShortSide = tempShortSide.Value
                    End If

                    If DLOradiusParams.SharedDLOWidth > 0 AndAlso overallShortSide > 0 Then
                        tempCalculatedShortSide = overallHeight - overallShortSide
                    End If

                    If CSSharedFunctions.NumberComparisons.LE(tempCalculatedShortSide, DLOradiusParams.SharedDLOWidth / 2, tolerance) AndAlso tempCalculatedShortSide > 0 Then
                        overallRadius = (tempCalculatedShortSide ^ 2 + (DLOradiusParams.SharedDLOWidth / 2) ^ 2) / (tempCalculatedShortSide * 2)
                    End If

                Case "Overall Radius Type"
                    If Not NewDimension.CurrentAnswer Is Nothing Then
                        Select Case NewDimension.CurrentAnswer.BackendName
                            ' With an individual radius, the stored short side is kept if its rise
                            ' fits within half the width; otherwise the stored radius is used to
                            ' derive a new short side, and the old value is restored if that
                            ' radius is too small.
                            Case "Individual Radius" ' Single Radius
                                tempShortSide = sourceWindowset.Dimensions.Item("Overall DLO Short Side")

                                If Not tempShortSide Is Nothing Then
                                    overallShortSide = tempShortSide.Value
                                End If

                                tempCalculatedShortSide = overallHeight - overallShortSide

                                If CSSharedFunctions.NumberComparisons.GT(tempCalculatedShortSide, DLOradiusParams.SharedDLOWidth / 2, tolerance) Then
                                    ' Clearing the rise means that if no stored radius is
                                    ' available, the write-back below is skipped.
                                    tempCalculatedShortSide = 0
                                    tempShortSide = sourceWindowset.Dimensions.Item("Overall DLO Radius")
                                    If Not tempShortSide Is Nothing Then
                                        overallRadius = tempShortSide.Value
                                    End If
                                    If overallRadius > 0 Then

                                        tempCalculatedShortSide = overallRadius - Math.Sqrt(overallRadius ^ 2 - (DLOradiusParams.SharedDLOWidth / 2) ^ 2)

                                        '5/19/2011 
                                        '3193 Change Option: Remove FCO 2841 (Box shaped rule)
                                        'Any change made that fails is immediately reset back to its initial value.

                                        If CSSharedFunctions.NumberComparisons.GE((DLOradiusParams.SharedDLOWidth / 2), overallRadius, tolerance) Then
                                            NewDimension.Value = oldDimension.Value

                                        ElseIf DLOradiusParams.SharedDLOWidth > 0 AndAlso CSSharedFunctions.NumberComparisons.GT(overallHeight, tempCalculatedShortSide, tolerance) Then
                                            overallShortSide = overallHeight - tempCalculatedShortSide

                                        End If

                                    End If
                                Else
                                    overallRadius = (tempCalculatedShortSide ^ 2 + ((DLOradiusParams.SharedDLOWidth / 2) ^ 2)) / (tempCalculatedShortSide * 2)

                                End If


                            ' With a shared radius, the radius is always recomputed from the
                            ' stored short side; for a half-in-square-out first window the short
                            ' side is first forced so the rise equals the half-width, making a
                            ' half circle.
                            Case "Shared Radius"
                                tempShortSide = sourceWindowset.Dimensions.Item("Overall DLO Short Side")

                                If Not tempShortSide Is Nothing Then
                                    overallShortSide = tempShortSide.Value

                                    If sourceWindowset.Windows.Count > 0 AndAlso CC_IsHalfInSquareOut(sourceWindowset.Windows.Item(0)) Then
                                        overallShortSide = overallHeight - DLOradiusParams.SharedDLOWidth / 2
                                    End If
                                End If


                                ' A short side that equals the overall height gives a rise of 0
                                ' and a division by zero in the next formula; the write-back then
                                ' needs both values to be positive.
                                If overallShortSide >= 0 Then
                                    tempCalculatedShortSide = overallHeight - overallShortSide
                                    overallRadius = (tempCalculatedShortSide ^ 2 + ((DLOradiusParams.SharedDLOWidth / 2) ^ 2)) / (tempCalculatedShortSide * 2)

                                End If
                        End Select
                    End If

                ' A facing change runs the same short-side-first, radius-fallback logic as the
                ' individual-radius case.
                Case "Overall DLO Radius Facing"


                    'Store the old short side
                    tempShortSide = sourceWindowset.Dimensions.Item("Overall DLO Short Side")

                    If Not tempShortSide Is Nothing Then
                        overallShortSide = tempShortSide.Value
                    End If

                    tempCalculatedShortSide = overallHeight - overallShortSide

                    ' A rise larger than the half-width means the stored short side cannot be met,
                    ' so the stored radius is used instead.
                    If CSSharedFunctions.NumberComparisons.GT(tempCalculatedShortSide, DLOradiusParams.SharedDLOWidth / 2, tolerance) Then
                        tempCalculatedShortSide = 0
                        tempShortSide = sourceWindowset.Dimensions.Item("Overall DLO Radius")
                        If Not tempShortSide Is Nothing Then
                            overallRadius = tempShortSide.Value
                        End If
                        If overallRadius > 0 Then

                            tempCalculatedShortSide = overallRadius - Math.Sqrt(overallRadius ^ 2 - (DLOradiusParams.SharedDLOWidth / 2) ^ 2)

                            If CSSharedFunctions.NumberComparisons.GE((DLOradiusParams.SharedDLOWidth / 2), overallRadius, tolerance) Then
                                NewDimension.Value = oldDimension.Value

                            ElseIf DLOradiusParams.SharedDLOWidth > 0 AndAlso CSSharedFunctions.NumberComparisons.GT(overallHeight, tempCalculatedShortSide, tolerance) Then
                                overallShortSide = overallHeight - tempCalculatedShortSide

                            End If

                        End If
                    Else
                        overallRadius = (tempCalculatedShortSide ^ 2 + ((DLOradiusParams.SharedDLOWidth / 2) ^ 2)) / (tempCalculatedShortSide * 2)

                    End If

            End Select

            ' Range checks run only for a direct short-side or radius edit; any failure restores
            ' newDimension to its old value and leaves the radius and short side as they were.
            If overallShortSideIsDirectlyChanged Then

                If tempCalculatedShortSide <= 0 Then

                    ' A rise of zero or less means no arc at all.
                    GoTo ResetRadiuses

                    'Important: The radius can be unlimited and the short side must be checked for the limit of the bounding box
                ElseIf tempCalculatedShortSide > 0 AndAlso DLOradiusParams.SharedDLOWidth = Single.MaxValue Then
                    ' A shared DLO width of Single.MaxValue is treated as having no usable
                    ' bounding box, so any positive rise is rejected.
                    GoTo ResetRadiuses


                ElseIf CSSharedFunctions.NumberComparisons.GT(tempCalculatedShortSide, DLOradiusParams.SharedDLOWidth / 2, tolerance) Then
                    ' A rise larger than the half-width would need more than a half circle.
                    GoTo ResetRadiuses

                ElseIf CSSharedFunctions.NumberComparisons.LT(overallRadius, DLOradiusParams.SharedDLOWidth / 2, tolerance) Then

                    ' A radius smaller than the half-width cannot span the DLO width.
                    GoTo ResetRadiuses

                ElseIf CSSharedFunctions.NumberComparisons.GT(tempCalculatedShortSide, overallHeight, tolerance) Then

                    ' The rise cannot be taller than the overall height of the bounding box.
                    GoTo ResetRadiuses

                End If


            End If

            'Set new calculated values back to the properties
            If tempCalculatedShortSide > 0 AndAlso overallRadius > 0 Then
                ' Radius and short side are always written as a pair, and only when both the rise
                ' and the radius are positive, so the two stay consistent with each other.
                tempShortSide = sourceWindowset.Dimensions.Item("Overall DLO Radius")
                If Not tempShortSide Is Nothing Then
                    tempShortSide.Value = overallRadius
                End If

                tempShortSide = sourceWindowset.Dimensions.Item("Overall DLO Short Side")
                If Not tempShortSide Is Nothing Then
                    If overallShortSide <= 0 Then
                        ' When no positive short side was set, it is derived from the overall
                        ' height less the rise. For example, a height of 30 and a rise of 12 give
                        ' 18.
                        tempShortSide.Value = overallHeight - tempCalculatedShortSide
                    Else
                        tempShortSide.Value = overallShortSide
                    End If

                End If
            End If

            ' Keeps a valid change from falling into the restore block below.
            Exit Sub

' Reached only by GoTo from the range checks; it restores the edited dimension without touching
' any other windowset dimension.
ResetRadiuses:
            'This condition forces the short side back to its original value, to trap an invalid radius
            NewDimension.Value = oldDimension.Value
            Exit Sub


        End If
    End Sub
#End Region



#End Region 'Methods

End Class
