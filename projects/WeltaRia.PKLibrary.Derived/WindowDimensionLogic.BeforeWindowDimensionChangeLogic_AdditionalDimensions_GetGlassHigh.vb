Imports System.Math
Imports TormeVex
Imports SharedLibrary.MathHelpers
Imports WeltaRia.PKLibrary.StileAndRailPanels
Imports TormeVex.SharedLibrary
Imports SharedLibrary.GenericQuestions
Imports SharedLibrary = TormeVex.SharedLibrary

Partial Public Class WindowDimensionLogic
    Inherits NonCS_DimensionLogic

#Region "BeforeWindowDimensionChangeLogic"

#Region "AdditionalDimensions"

    ''' <summary>
    ''' Returns how many distinct glass rows sit under the parent window. A row is identified by
    ''' StartY, compared with SinglesAreEqual.
    ''' </summary>
    Private Function BeforeWindowDimensionChangeLogic_AdditionalDimensions_GetGlassHigh(ByVal oParentWindow As Object) As Integer
        Dim oColGlass As New WindowList

        'To handle the glass either side of a single slider ribbon,
        'check the row position of the glass before adding it to the list, so that
        'glass on a row that is already in the list is not counted twice.

        For Each oGlass As AWindow In CommonConstants.FindSubUnits(oParentWindow, "Glass")
            Dim bShouldAddToList As Boolean = False
            For Each oWindow As AWindow In oColGlass
                If CommonConstants.SinglesAreEqual(oWindow.StartY, oGlass.StartY) Then
                    ' A glass whose StartY matches one already listed is not added. The flag
                    ' marks a row that has already been seen.
                    bShouldAddToList = True
                    Exit For
                End If
            Next

            If Not bShouldAddToList Then
                oColGlass.Add(oGlass)
            End If

        Next

        'The ixvenex single slider always counts as one glass unit high
        If CSSharedFunctions.CC_IsIxvenex(oParentWindow) And CSSharedFunctions.CC_IsSingleSlider(oParentWindow) Then
            ' Any count above 1 collapses to 1. A count of 0 stays 0.
            If oColGlass.Count > 1 Then
                Return 1
            End If
        End If

        Return oColGlass.Count
    End Function

    ''' <summary>
    ''' The value snaps to the nearest 1/64 (0.015625) step only if SinglesAreEqual treats it as
    ''' equal to that step. Otherwise it is returned unchanged.
    ''' </summary>
    Private Function BeforeWindowDimensionChangeLogic_AdditionalDimensions_RemoveInsignificantDigits(ByVal sValue As Single) As Single
        If CommonConstants.SinglesAreEqual(sValue, MathHelpers.Round(sValue, 0.015625, GeneralMath.RoundDirection.Nearest)) Then
            sValue = MathHelpers.Round(sValue, 0.015625, GeneralMath.RoundDirection.Nearest)
        End If
        Return sValue
    End Function


#End Region

#End Region

#Region "CalculateBayDimensions - Overrides"

    ''' <summary>
    ''' Calculates the Radii for a bay set and fires off a BayCalculationProperties object to the method.
    ''' </summary>
    ''' <param name="SourceWindowset">In an instance where the radius dimensions are found on the windowset level.</param>
    ''' <param name="NewDimension">The dimensions with new information (values or answers) that can then be used to then calculate the radii of the pieces and allocate answers to the other dimensions that build the bay.</param>
    ''' <param name="OldDimension">The very base values depending on your dimension being had. </param>
    Public Overrides Function CalculateBayDimensions(ByVal SourceWindowset As AWindowset, ByVal NewDimension As Dimension, ByVal OldDimension As Dimension) As BayCalculationProperties
        'Only calculate bay and bow dimensions at the windowset view as the calculations get too complex for the windows
        'Determine Which DimensionChangeFuction is needed to calculate
        BB_BowBayFiltering(NewDimension, OldDimension, SourceWindowset)
        'Call the standard Radii calculation
        Dim oCalc As New BayCalculationProperties(SourceWindowset)
        Return oCalc
    End Function

    ''' <summary>
    ''' This takes the same steps as the windowset-only overload. The result is always built
    ''' from SourceWindowset.
    ''' </summary>
    Public Overrides Function CalculateBayDimensions(ByVal SourceWindowset As AWindowset, ByVal SourceWindow As AWindow, ByVal NewDimension As Dimension, ByVal OldDimension As Dimension) As BayCalculationProperties
        'Only calculate bay and bow dimensions at the windowset view as the calculations get too complex for the windows
        'Determine Which DimensionChangeFuction is needed to calculate
        BB_BowBayFiltering(NewDimension, OldDimension, SourceWindowset)
        'Call the standard Radii calculation
        Dim oCalc As New BayCalculationProperties(SourceWindowset)
        Return oCalc
    End Function

#End Region

#Region "CalculateBowDimensions - Overrides"

    ''' <summary>
    ''' Calculates the Radii for a bow set and fires off a BowCalculationProperties object to the method.
    ''' </summary>
    ''' <param name="SourceWindowset">In an instance where the radius dimensions are found on the windowset level.</param>
    ''' <param name="NewDimension">The dimensions with new information (values or answers) that can then be used to then calculate the radii of the pieces and allocate answers to the other dimensions that build the bow.</param>
    ''' <param name="OldDimension">The very base values depending on your dimension being had. </param>
    Public Overrides Function CalculateBowDimensions(ByVal SourceWindowset As AWindowset, ByVal NewDimension As Dimension, ByVal OldDimension As Dimension) As BowCalculationProperties
        'Only calculate bay and bow dimensions at the windowset view as the calculations get too complex for the windows
        'Determine Which DimensionChangeFuction is needed to calculate
        BB_BowBayFiltering(NewDimension, OldDimension, SourceWindowset)
        'Call the standard Radii calculation
        Dim oCalc As New BowCalculationProperties(SourceWindowset)
        Return oCalc
    End Function

    Public Overrides Function CalculateBowDimensions(ByVal SourceWindowset As AWindowset, ByVal SourceWindow As AWindow, ByVal NewDimension As Dimension, ByVal OldDimension As Dimension) As BowCalculationProperties
        'Only calculate bay and bow dimensions at the windowset view as the calculations get too complex for the windows
        'Determine Which DimensionChangeFuction is needed to calculate
        BB_BowBayFiltering(NewDimension, OldDimension, SourceWindowset)
        'Call the standard Radii calculation
        Dim oCalc As New BowCalculationProperties(SourceWindowset)
        Return oCalc
    End Function

#End Region

#Region "Rectangle/Eyebrow/Returns"

    Public Overrides Sub DimensionChangeLogicRectangle(ByVal NewDimension As WeltaRia.Dimension, ByVal OldDimension As WeltaRia.Dimension, ByVal windowset As WeltaRia.AWindowset)
        'Only execute rectangle logic if the windowset is not a ribbon windowset.
        'A ribbon titled window will be treated as a rectangle, but its height measured from top to bottom will need to be spread across all
        'glass units that compose the ribbon
        If windowset.NumberHigh <= 1 Then
            ' Sets with two or more units high get no rectangle logic from this override.
            MyBase.DimensionChangeLogicRectangle(NewDimension, OldDimension, windowset)
        End If
    End Sub

    ''' <summary>
    ''' Extended so that vinyl half circles without legs
    ''' do not constrain Overall Frame Radius, OFW, OFH combinations
    ''' </summary>
    ''' <param name="NewDimension"></param>
    ''' <param name="OldDimension"></param>
    ''' <param name="windowset"></param>
    ''' <remarks></remarks>
    Public Overrides Sub DimensionChangeLogicEyebrow(ByVal NewDimension As Dimension, ByVal OldDimension As Dimension, ByVal windowset As AWindowset)

        Dim bIsIxvenex As Boolean = False

        'Check for a vinyl half circle without legs before continuing
        If windowset.Windows.Count > 0 Then
            ' Only the first window decides this for the whole windowset. And evaluates all
            ' three operands, not just the first.
            If CSSharedFunctions.CC_IsVinyl(windowset.Windows(0)) And windowset.Windows(0).WindowType = WindowTypes.Half And windowset.Windows(0).ParentWindowset.Name.Contains("Half Circle w/o Legs") Then
                bIsIxvenex = True
            End If
        End If

        If bIsIxvenex Then
            'Throw up a different logic that enables the desired functionality. 
            'This block of code is taken from the 1/4 circle logic, but 
            '   rather than the rise the half circle height plays the same part
            bIsIxvenex = False

            ' The flag is reset and reused here. From now on it means the half circle match
            ' below handled the change, and only then is the base eyebrow logic skipped.
            Dim v As Single
            Select Case NewDimension.BackendName

                Case "Overall Frame Width"
                    If windowset.Dimensions("Overall Frame Height").Value > 0 Then
                        ' The values must match exactly, with no tolerance. Example: OFW 48
                        ' and OFH 24 set OFR from windowset.Height.
                        If windowset.Dimensions("Overall Frame Width").Value / 2 = windowset.Dimensions("Overall Frame Height").Value Then
                            bIsIxvenex = True
                            windowset.Dimensions("Overall Frame Radius").Value = windowset.Height
                        End If
                    ElseIf windowset.Dimensions("Overall Frame Radius").Value > 0 Then
                        If windowset.Dimensions("Overall Frame Radius").Value = windowset.Width / 2 Then
                            bIsIxvenex = True
                            windowset.Dimensions("Overall Frame Height").Value = windowset.Width / 2
                        End If
                    End If
                    v = 0.25
                    If windowset.Dimensions("Overall Frame Height").Value > 0 Then
                        If windowset.Dimensions("Overall Frame Width").Value / 2 = windowset.Dimensions("Overall Frame Height").Value Then
                            bIsIxvenex = True
                            windowset.Dimensions("Overall Frame Radius").Value = windowset.Height
                        End If
                    Else
                        If windowset.Dimensions("Overall Frame Radius").Value > 0 Then
                            If windowset.Dimensions("Overall Frame Radius").Value = windowset.Width / 2 Then
                                bIsIxvenex = True
                                windowset.Dimensions("Overall Frame Height").Value = windowset.Width / 2
                            End If
                        End If
                    End If
                Case "Overall Frame Height"
                    If windowset.Dimensions("Overall Frame Width").Value > 0 And windowset.Dimensions("Overall Frame Height").Value = windowset.Dimensions("Overall Frame Width").Value / 2 Then
                        bIsIxvenex = True
                        windowset.Dimensions("Overall Frame Radius").Value = windowset.Width / 2
                    End If
                ' This check has no guard for zero. OFR 0 with OFW 0 counts as a match, sets
                ' OFH to half the windowset width, and skips the base logic.
                Case "Overall Frame Radius"
                    If windowset.Dimensions("Overall Frame Radius").Value = windowset.Dimensions("Overall Frame Width").Value / 2 Then
                        bIsIxvenex = True
                        windowset.Dimensions("Overall Frame Height").Value = windowset.Width / 2
                    End If
            End Select
        End If

        If Not bIsIxvenex Then
            MyBase.DimensionChangeLogicEyebrow(NewDimension, OldDimension, windowset)
        End If

    End Sub

    Public Overrides Sub DimensionChangeLogicEyebrowAboveSpringline(ByVal NewDimension As WeltaRia.Dimension, ByVal OldDimension As WeltaRia.Dimension, ByVal windowset As WeltaRia.Windowset)

        'Prevent entering a short side value greater than total frame height
        If NewDimension.MeasurementKind = MeasurementTypes.Linear Then
            ' Linear changes clamp the short side before the radius is looked at.
            EyebrowAboveSpringline_SetShortSideBasedOnDrop(windowset)
        End If

        'Before setting any of the dimensions, set the radius before the width and height.
        'Determine if the OFR has been adjusted because the effect on the OFW can be negatively impacted
        If NewDimension.BackendName = "Overall Frame Width" AndAlso NewDimension.Value > 0 Then
            Dim dimR As Dimension = Nothing
            Dim rise As Single
            dimR = windowset.Dimensions("Overall Frame Radius")
            ' A radius shorter than half the new width has no real rise, so Sqrt of a negative
            ' number gives NaN. For example, OFW 60 and OFR 25 give 625 - 900 under the root.
            ' A radius exactly half the width gives a rise equal to the radius and leaves the
            ' radius as it is.
            If Not dimR Is Nothing AndAlso dimR.Value > 0 AndAlso dimR.Value <= NewDimension.Value / 2 Then
                rise = CType(dimR.Value - Sqrt((dimR.Value ^ 2) - ((NewDimension.Value / 2) ^ 2)), Single)
                If Single.IsNaN(rise) Then

                    Dim dimTotalFrameWidth As Dimension = windowset.Dimensions("Overall Frame Width")
                    Dim dimTotalFrameHeight As Dimension = windowset.Dimensions("Overall Frame Height")
                    Dim dimSideHeight As Dimension = windowset.Dimensions("Overall Frame Short Side")


                    If Not dimTotalFrameWidth Is Nothing AndAlso Not dimTotalFrameHeight Is Nothing AndAlso Not dimSideHeight Is Nothing Then

                        'Formula is radius = (width² + 4(height-side)²)/8(height-side)
                        Dim dblOFW As Single = dimTotalFrameWidth.Value
                        Dim dblOFH As Single = dimTotalFrameHeight.Value
                        Dim dblSH As Single
                        Dim dblNewRadius As Single
                        dblSH = dimSideHeight.Value

                        dblNewRadius = 0

                        If dblOFW > 0 AndAlso dblOFH > 0 AndAlso dblSH > 0 Then
                            'radius = (width² + 4(height-side)²)/8(height-side)
                            dblNewRadius = (dblOFW ^ 2 + 4 * (dblOFH - dblSH) ^ 2) / (8 * (dblOFH - dblSH))
                            ' When OFH equals the short side, the denominator is zero and the
                            ' result is infinite or NaN. In that case the radius is left
                            ' unchanged.
                            If Not Single.IsNaN(dblNewRadius) AndAlso Not Single.IsInfinity(dblNewRadius) Then
                                dimR.Value = dblNewRadius
                            End If
                        End If

                    End If
                End If
            End If
        End If

        ' The base logic always runs, whether or not the radius was replaced above, so it sees
        ' any new radius before it handles width and height.
        MyBase.DimensionChangeLogicEyebrowAboveSpringline(NewDimension, OldDimension, windowset)

    End Sub

#End Region

#Region "Sub Unit Dimension"

    Protected Overrides Sub StandardRailSubUnitDimenesionFiltering(ByVal SourceWindowset As AWindowset, ByVal SourceWindow As AWindow, ByVal SourceSubUnit As AWindow)
        MyBase.StandardRailSubUnitDimenesionFiltering(SourceWindowset, SourceWindow, SourceSubUnit)
        ' Visibility is set after the base filtering so it takes effect over what the base
        ' set.
        SetRailStileDimensionVisibility(SourceSubUnit)
    End Sub

    Protected Overrides Sub StandardStileSubUnitDimenesionFiltering(ByVal SourceWindowset As AWindowset, ByVal SourceWindow As AWindow, ByVal SourceSubUnit As AWindow)
        MyBase.StandardStileSubUnitDimenesionFiltering(SourceWindowset, SourceWindow, SourceSubUnit)

        Dim bIsStile As Boolean = SourceSubUnit.SubUnitName.Contains("Stile")

        SetRailStileDimensionVisibility(SourceSubUnit)

    End Sub

    Protected Overrides Sub StandardIntRailSubUnitDimenesionFiltering(ByVal SourceWindowset As AWindowset, ByVal SourceWindow As AWindow, ByVal SourceSubUnit As AWindow)
        MyBase.StandardIntRailSubUnitDimenesionFiltering(SourceWindowset, SourceWindow, SourceSubUnit)

        'Show only the "Milenix Location" answer of "Intermediate Rail Location Entry" and lock it
        Dim dimFractional As Dimension
        dimFractional = SourceSubUnit.Dimensions("Intermediate Rail Location Entry")
        If Not dimFractional Is Nothing Then
            ' If the answer is missing, the entry dimension is left as the base filtering set
            ' it.
            Dim ansMilenix As Answer = dimFractional.Answers("Milenix Location")
            If Not ansMilenix Is Nothing Then
                ' All answers are hidden first, so the answer made current is the only one
                ' visible.
                dimFractional.Answers.HideAllAnswers()
                ansMilenix.Visible = True
                dimFractional.CurrentAnswer = ansMilenix
                dimFractional.Locked = True
            End If
            dimFractional = Nothing
        End If

        ' This dimension is locked whether or not the entry dimension exists.
        dimFractional = SourceSubUnit.Dimensions("Intermediate Rail Location")
        If Not dimFractional Is Nothing Then
            dimFractional.Locked = True
        End If
        dimFractional = Nothing

    End Sub

    Protected Overrides Sub StandardIntStileSubUnitDimenesionFiltering(ByVal SourceWindowset As AWindowset, ByVal SourceWindow As AWindow, ByVal SourceSubUnit As AWindow)
        MyBase.StandardIntStileSubUnitDimenesionFiltering(SourceWindowset, SourceWindow, SourceSubUnit)

        'Hide the stile width
        Dim [dim] As Dimension

        ' The loop stops at the first linear dimension with this name. A non-linear dimension
        ' with the same name is not hidden.
        For Each [dim] In SourceSubUnit.Dimensions
            If [dim].MeasurementKind = MeasurementTypes.Linear Then
                If [dim].BackendName = "Intermediate Stile Width" Then
                    [dim].Visible = False
                    Exit For
                End If
            End If
        Next

    End Sub

    ''' <summary>
    ''' Filters the dimensions of a slab subunit
    ''' </summary>
    ''' <param name="SourceWindowset">The windowset at the top of the subunit being filtered</param>
    ''' <param name="SourceWindow">The window at the top of the subunit being filetered</param>
    ''' <param name="SourceSubUnit">The SubUnit being filtered</param>
    ''' <remarks></remarks>
    Public Overrides Sub StandardSlabSubUnitDimenesionFiltering(ByVal SourceWindowset As AWindowset, ByVal SourceWindow As AWindow, ByVal SourceSubUnit As AWindow)

        'Call Overriden Slab Logic First
        MyBase.StandardSlabSubUnitDimenesionFiltering(SourceWindowset, SourceWindow, SourceSubUnit)

        'Lift and slide and multi slide panels get their own filtering
        If CSSharedFunctions.CC_IsLiftandSlide(SourceWindow) Or CSSharedFunctions.CC_IsMultiSlide(SourceWindow) Then
            ' This runs after the base filtering, so its settings are applied last. Or
            ' evaluates both product checks.
            LibraryObject.RunPKLibraryClassFunction(1010, "WindowDimensionFiltering_LiftAndSlide", "LiftAndSlide_StandardSlabSubUnitDimenesionFiltering", SourceWindowset, SourceWindow, SourceSubUnit)
        End If
    End Sub

    ''' <summary>
    ''' Runs the dimension logic of a slab subunit
    ''' </summary>
    ''' <param name="SourceWindowset"></param>
    ''' <param name="SourceWindow"></param>
    ''' <param name="SourceSubUnit"></param>
    ''' <remarks></remarks>
    Public Overrides Sub StandardSlabSubUnitDimensionLogic(ByVal SourceWindowset As AWindowset, ByVal SourceWindow As AWindow, ByVal SourceSubUnit As AWindow, Optional ByVal SourceParentSubUnit As AWindow = Nothing)
        'Calling the lift and slide logic for the PET subunit, if part of a lift and slide panel, instead of the base logic
        If SourceWindow.ProductType = ProductTypes.LiftandSlide Then
            LibraryObject.RunPKLibraryClassFunction(1010,
                                                    "WindowDimensionFiltering_LiftAndSlide",
                                                    "LiftAndSlide_StandardSlabSubUnitDimensionLogic",
                                                    SourceWindowset, SourceWindow, SourceSubUnit, SourceParentSubUnit)
        Else
            MyBase.StandardSlabSubUnitDimensionLogic(SourceWindowset, SourceWindow, SourceSubUnit, SourceParentSubUnit)
        End If
    End Sub

    ''' <summary>
    ''' This is the inverse of CalculateStileAndRailWidthFromFace. Example: with an offset of
    ''' 0.5, a width of 3 gives a face of 2.5, and back to 3.
    ''' </summary>
    Private Function CalculateStileAndRailFaceFromWidth(ByVal sWidth As Single, ByVal oComponent As Window) As Single
        Return sWidth - sFaceToWidth
    End Function

    Private Function CalculateStileAndRailWidthFromFace(ByVal sFace As Single, ByVal oComponent As Window) As Single
        Return sFace + sFaceToWidth
    End Function

#End Region

#Region "SyncWindowToWindowsetDimensions"

    ''' <summary>
    ''' Only glass units with exactly one lite are checked. A unit is redrawn when its lite
    ''' differs from it by more than 0.001 in width or height.
    ''' </summary>
    Private Sub ValidateStileandRailGlassSubUnit(ByVal oW As AWindow)

        Dim colGU As WindowList = GetAllSubUnits(oW, SubUnitTypes.Glass)
        If Not colGU Is Nothing AndAlso colGU.Count > 0 Then
            For Each oGlass As Window In colGU
                If oGlass.glass.Count = 1 Then 'one lite of glass for now.
                    If (Math.Abs(oGlass.glass(0).Width - oGlass.Width) > 0.001) OrElse (Math.Abs(oGlass.glass(0).Height - oGlass.Height) > 0.001) Then
                        oGlass.DrawMe()
                    End If
                End If
            Next oGlass
        End If

    End Sub


    ''' <summary>
    ''' Searches depth first and includes oWindow itself when its type matches. Parents come
    ''' before their sub units in the result.
    ''' </summary>
    Private Function GetAllSubUnits(ByVal oWindow As Window, ByVal suType As SubUnitTypes) As WindowList
        Dim colWindows As New WindowList

        If oWindow.SubUnitType = suType Then
            colWindows.Add(oWindow)
        End If

        For Each w As Window In oWindow.SubUnits
            colWindows.AddRange(GetAllSubUnits(w, suType))
        Next

        Return colWindows
    End Function


    '''<summary>Syncs the windows of a windowset to the windowset's dimensions.</summary>
    '''<remarks>Bow and bay windowsets are laid out window by window from the windowset's
    '''start position instead of running the standard syncs.</remarks>
    Public Overrides Sub SyncWindowToWindowsetDimensions(ByVal SourceWindowSet As AWindowset)

        If Not BB_IsBowBay(SourceWindowSet) Then
            If SourceWindowSet.NumberHigh > 1 OrElse SourceWindowSet.ProductConfiguration = ProductConfigurations.Ribbon Then

                ' Sticky flags are validated before the base sync so the sync works from the
                ' reset flags. The multi-high awning sync must come after the base sync.
                ValidateStickyHeight(SourceWindowSet)

                MyBase.SyncWindowToWindowsetDimensions(SourceWindowSet)
                SyncWindowToWindowsetDimensions_MultiHighAwning(SourceWindowSet)
            Else

                'There now is a chance that mulls could move w/ lite dimensions. Update Mull heights
                'before windowset height validation occurs.
                If SourceWindowSet.mulls.Count > 0 AndAlso SourceWindowSet.Windows.Count > 0 _
                        AndAlso CSSharedFunctions.IsConfigurationSyncingWindowsets(SourceWindowSet.PropertyBag) _
                        AndAlso WindowsetNeedsMullHeightReset(SourceWindowSet) Then
                    ' Only the first mull is reset, against the first window. This happens
                    ' before the base sync validates the windowset height.
                    ResetMullHeightToWindowHeight(SourceWindowSet.mulls(0), SourceWindowSet.Windows(0))
                End If
                MyBase.SyncWindowToWindowsetDimensions(SourceWindowSet)

                ' Folding and multi slide windows rerun their panel logic for each frame
                ' dimension. All other windows only update stile and rail panels.
                For Each oW As Window In SourceWindowSet.Windows
                    If CSSharedFunctions.CC_IsFoldingDoorOrWindow(oW) Or CSSharedFunctions.CC_IsMultiSlide(oW) Then
                        Dim w As Dimension = oW.Dimensions("Frame Width")
                        If Not w Is Nothing Then
                            ' The same dimension is passed as both new and old, so the panel
                            ' logic reruns on the current value. The stile and rail update
                            ' runs once for each frame dimension present, and not at all if
                            ' neither exists.
                            BeforeWindowDimensionChangeLogic_IndividualPanelDimension(w, w, oW)
                            UpdateStileAndRailPanelDimensions(oW)
                        End If
                        Dim h As Dimension = oW.Dimensions("Frame Height")
                        If Not h Is Nothing Then
                            BeforeWindowDimensionChangeLogic_IndividualPanelDimension(h, h, oW)
                            UpdateStileAndRailPanelDimensions(oW)
                        End If
                    Else
                        UpdateStileAndRailPanelDimensions(oW)
                    End If
                Next


                'make sure the Overall Frame Width = manually entered fixed widths
                Select Case SourceWindowSet.ProductConfiguration
                    Case ProductConfigurations.CornerWindow
                        Dim fFrameWidth As Single
                        Dim dimSide1Width As Dimension = SourceWindowSet.Dimensions("Side 1 Width")
                        Dim dimSide2Width As Dimension = SourceWindowSet.Dimensions("Side 2 Width")
                        'include the width of the first angled mull
                        For Each oMull As Mull In SourceWindowSet.mulls
                            Dim qfMullAngleType As ExtensibleMullQuestion = oMull.Questions("Mull Angle Type")
                            If Not qfMullAngleType Is Nothing AndAlso Not qfMullAngleType.CurrentAnswer Is Nothing AndAlso qfMullAngleType.CurrentAnswerBackendName = "Angled Mull" Then
                                ' Only the first angled mull counts. Example: sides of 36 and
                                ' 36, a mull of 2 and a corner offset of 1 give 36 + 36 + 2 -
                                ' 2 = 72.
                                fFrameWidth = dimSide1Width.Value + dimSide2Width.Value + oMull.Value - 2 * CSSharedFunctions.Corner_ReturnOverallFrameOffsetOnCorner(SourceWindowSet)
                                Exit For
                            End If
                        Next
                        ' If mulls exist but none is angled, the width stays 0 and the
                        ' windowset is left unchanged.
                        If fFrameWidth = 0 AndAlso SourceWindowSet.mulls.Count = 0 Then
                            fFrameWidth = dimSide1Width.Value + dimSide2Width.Value - 2 * CSSharedFunctions.Corner_ReturnOverallFrameOffsetOnCorner(SourceWindowSet)
                        End If


                        ' Differences of 1/128 (0.0078125) or less are ignored. A larger one
                        ' replays the same before, change and after sequence as an edit of
                        ' Overall Frame Width, followed by the tip-to-tip logic.
                        If fFrameWidth > 0 AndAlso fFrameWidth <> SourceWindowSet.Width AndAlso Math.Abs(fFrameWidth - SourceWindowSet.Width) > 0.0078125 Then
                            SourceWindowSet.Dimensions.SetDimensionValue("Overall Frame Width", fFrameWidth)
                            Me.BeforeWindowSetDimensionChangeLogic(SourceWindowSet.Dimensions("Overall Frame Width"), SourceWindowSet.Dimensions("Overall Frame Width"), SourceWindowSet)
                            SourceWindowSet.DimensionChangeLogic(SourceWindowSet.Dimensions("Overall Frame Width"), SourceWindowSet.Dimensions("Overall Frame Width"))
                            Me.AfterWindowSetDimensionChangeLogic(SourceWindowSet.Dimensions("Overall Frame Width"), SourceWindowSet.Dimensions("Overall Frame Width"), SourceWindowSet)
                            BeginTipToTipDimensionLogic(SourceWindowSet)
                            StandardTipToTipDimensionLogic(SourceWindowSet, SharedLibrary.GetTipToTipType(SourceWindowSet.Dimensions))
                        End If

                    Case Else

                End Select

            End If
        Else
            'Process for the Bowbay Syncing
            'This can handle sizing change syncing

            Dim sStartX As Single = SourceWindowSet.StartX
            Dim sStartY As Single = SourceWindowSet.StartY
            Dim sWidth As Single = SourceWindowSet.Width
            Dim sHeight As Single = SourceWindowSet.Height

            Dim sMaxHeight As Single = Single.MinValue
            For Each oW As Window In SourceWindowSet.Windows
                ' Every window starts at the windowset's StartY and is laid out left to right.
                ' A mull on the right adds its width to the running X before the next window
                ' is placed.
                oW.StartX = sStartX
                oW.StartY = sStartY
                If SourceWindowSet.GrowSize Then
                    sStartX = sStartX + oW.Width
                Else
                    If SourceWindowSet.ProductConfiguration = ProductConfigurations.SingleHung Or SourceWindowSet.ProductConfiguration = ProductConfigurations.DoubleHung Then
                        sStartX = sStartX + oW.Width
                    Else
                        ' Windows that are not SH or DH and not GrowSize take their width from
                        ' the windowset by index. That width is written back into Frame Width.
                        Dim sWindowWidth As Single = SourceWindowSet.GetWidth(SourceWindowSet.Windows.IndexOf(oW))
                        sStartX = sStartX + sWindowWidth
                        oW.Dimensions("Frame Width").Value = sWindowWidth
                    End If
                End If

                If oW.Height > sMaxHeight Then sMaxHeight = oW.Height
                Dim m As Mull = oW.RightMull
                If Not IsNothing(m) Then
                    m.StartX = sStartX
                    m.StartY = SourceWindowSet.StartY
                    ' Vertical and bow-bay horizontal mulls that have an answer use its value.
                    ' All others take their width from the windowset by mull index.
                    If (m.MullType = MullTypes.Vertical Or m.MullType = MullTypes.BowBayHorizontal) And Not m.CurrentAnswer Is Nothing Then
                        m.Width = m.CurrentAnswer.FloatValue
                    Else
                        m.Width = SourceWindowSet.GetVerticaMullWidth(SourceWindowSet.mulls.IndexOf(m))
                    End If
                    sStartX = sStartX + m.Width
                    ' A mull takes the height of the window to its left.
                    m.Height = oW.Height
                End If
            Next
            sWidth = sStartX - SourceWindowSet.StartX
            sHeight = sMaxHeight

        End If

    End Sub

    ''' <summary>
    ''' Collects the windows of each row and column and resets the sticky widths and heights of rows and columns that can move.
    ''' Sticky widths and heights are turned off for a single window, a single column or a single row.
    ''' </summary>
    ''' <param name="SourceWindowset"></param>
    ''' <remarks></remarks>
    Private Sub ValidateStickyHeight(ByVal SourceWindowset As AWindowset)
        Dim dblHighStartY() As Single
        ReDim dblHighStartY(SourceWindowset.NumberHigh - 1)

        Dim dblWideStartX() As Single
        ReDim dblWideStartX(SourceWindowset.NumberWide - 1)

        Dim blnCanMoveWideRow() As Boolean
        ReDim blnCanMoveWideRow(SourceWindowset.NumberHigh - 1)

        Dim blnCanMoveHighRow() As Boolean
        ReDim blnCanMoveHighRow(SourceWindowset.NumberWide - 1)

        Dim colWideRows(SourceWindowset.NumberHigh - 1) As WindowList, colHighRows(SourceWindowset.NumberWide - 1) As WindowList

        Dim WideAnswers(SourceWindowset.NumberHigh - 1) As Answer, HighAnswers(SourceWindowset.NumberWide - 1) As Answer

        Dim iTotalRowsColumns As Integer = IIf(SourceWindowset.NumberHigh > SourceWindowset.NumberWide, SourceWindowset.NumberHigh, SourceWindowset.NumberWide)

        ' The loop runs to the larger of the two counts, inclusive. The UBound checks keep
        ' each array's index in range.
        For i As Integer = 0 To iTotalRowsColumns

            'Set the Wide Start dimensions correctly
            If i <= UBound(dblHighStartY) Then
                dblHighStartY(i) = SourceWindowset.StartX
                colWideRows(i) = New WindowList
                'Set this true by default
                blnCanMoveWideRow(i) = True
                WideAnswers(i) = Nothing

            End If

            If i <= UBound(dblWideStartX) Then
                dblWideStartX(i) = SourceWindowset.StartY
                colHighRows(i) = New WindowList
                'Set this true by default
                blnCanMoveHighRow(i) = True
                HighAnswers(i) = Nothing

            End If

        Next

        Dim w1 As AWindow
        Dim WideIndex, HighIndex As Integer
        For Each w1 In SourceWindowset.Windows

            ' Only the first grid position places a window. Row selects its wide row and
            ' Column selects its high column.
            WideIndex = w1.GridPositions(0).Row
            HighIndex = w1.GridPositions(0).Column

            If Not w1.GridPositions Is Nothing AndAlso w1.GridPositions.Count > 0 Then

                If Not colWideRows(WideIndex).Contains(w1) Then
                    colWideRows(WideIndex).Add(w1)
                End If

                If Not colHighRows(HighIndex).Contains(w1) Then
                    colHighRows(HighIndex).Add(w1)
                End If

            End If

            ' A column can move only if no window in it has a sticky height and the set does
            ' not grow in size. Each window's flags count here before the single row or column
            ' resets below clear them.
            blnCanMoveHighRow(HighIndex) = blnCanMoveHighRow(HighIndex) And Not w1.StickyHeight And Not SourceWindowset.GrowSize
            blnCanMoveWideRow(WideIndex) = blnCanMoveWideRow(WideIndex) And Not w1.StickyWidth And Not SourceWindowset.GrowSize


            ' Because this is an ElseIf chain, a lone window clears both flags. Otherwise a
            ' single column clears only sticky width and a single row clears only sticky
            ' height.
            If SourceWindowset.Windows.Count = 1 Then 'check if it's the only window then turn stickies off.

                w1.StickyWidth = False
                w1.StickyHeight = False

            ElseIf SourceWindowset.NumberWide = 1 Then  'Check if the only one wide set stickywidth to false

                w1.StickyWidth = False

            ElseIf SourceWindowset.NumberHigh = 1 Then  'check if the only one high then set stickyheight to false

                w1.StickyHeight = False

            End If


        Next w1

        ' A GrowSize set resets nothing. Other rows and columns are reset only when every
        ' window in them is free to move.
        For r As Integer = 0 To iTotalRowsColumns

            If r <= UBound(dblHighStartY) Then

                If SourceWindowset.GrowSize Then Continue For

                If blnCanMoveWideRow(r) Then ResetStickyWidths(colWideRows(r))

            End If

            If r <= UBound(dblWideStartX) Then

                If SourceWindowset.GrowSize Then Continue For

                If blnCanMoveHighRow(r) Then ResetStickyHeights(colHighRows(r))

            End If

        Next


    End Sub

#End Region

End Class
