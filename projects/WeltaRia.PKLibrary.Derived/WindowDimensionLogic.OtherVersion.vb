' Another version of members of WindowDimensionLogic that its built pieces also hold: those are built, these are not (see README).
Partial Public Class WindowDimensionLogic

    ''' <summary>
    ''' Starts from the base offsets and replaces each side with an attribute lookup keyed by the
    ''' tip to tip measurement's name and the side's name, first for the first window's series and
    ''' then for "Default". A side keeps its base offset when neither lookup gives a positive
    ''' number. For example, a series value of "0" fails the test, so a "Default" value of "0.5"
    ''' gives 0.5.
    ''' </summary>
    Public Overrides Function GetTipToTipOffsets(ByVal SourceWindowset As AWindowset, ByVal CurrentTipToTipMeasurement As TipToTipTypes) As OffsetSettings
        Dim toReturn As OffsetSettings = MyBase.GetTipToTipOffsets(SourceWindowset, CurrentTipToTipMeasurement)
        Dim strReturnValue As String
        Dim strProductSeries = "Default"

        ' Needs at least one window in the windowset; the series name replaces the "Default" the
        ' variable began with.
        strProductSeries = SourceWindowset.Windows(0).SeriesName

        strReturnValue = Nothing
        strReturnValue = SourceWindowset.LookupAttribute("10", CurrentTipToTipMeasurement.ToString, "Left Side Offset", strProductSeries)
        ' Len is 0 for Nothing as well as for an empty string, and AndAlso stops before CSng
        ' unless the text is numeric, so a missing or non-numeric value falls through to the
        ' "Default" lookup instead of throwing.
        If Len(strReturnValue) > 0 AndAlso IsNumeric(strReturnValue) = True AndAlso CSng(strReturnValue) > 0 Then
            toReturn.LeftSideOffset = CSng(strReturnValue)
        Else
            'try default
            strReturnValue = SourceWindowset.LookupAttribute("10", CurrentTipToTipMeasurement.ToString, "Left Side Offset", "Default")
            If Len(strReturnValue) > 0 AndAlso IsNumeric(strReturnValue) = True AndAlso CSng(strReturnValue) > 0 Then
                toReturn.LeftSideOffset = CSng(strReturnValue)
            End If
        End If

        strReturnValue = Nothing
        strReturnValue = SourceWindowset.LookupAttribute("10", CurrentTipToTipMeasurement.ToString, "Right Side Offset", strProductSeries)
        If Len(strReturnValue) > 0 AndAlso IsNumeric(strReturnValue) = True AndAlso CSng(strReturnValue) > 0 Then
            toReturn.RightSideOffset = CSng(strReturnValue)
        Else
            'try default
            strReturnValue = SourceWindowset.LookupAttribute("10", CurrentTipToTipMeasurement.ToString, "Right Side Offset", "Default")
            If Len(strReturnValue) > 0 AndAlso IsNumeric(strReturnValue) = True AndAlso CSng(strReturnValue) > 0 Then
                toReturn.RightSideOffset = CSng(strReturnValue)
            End If
        End If

        strReturnValue = Nothing
        strReturnValue = SourceWindowset.LookupAttribute("10", CurrentTipToTipMeasurement.ToString, "Top Offset", strProductSeries)
        If Len(strReturnValue) > 0 AndAlso IsNumeric(strReturnValue) = True AndAlso CSng(strReturnValue) > 0 Then
            toReturn.TopOffset = CSng(strReturnValue)
        Else
            strReturnValue = SourceWindowset.LookupAttribute("10", CurrentTipToTipMeasurement.ToString, "Top Offset", "Default")
            If Len(strReturnValue) > 0 AndAlso IsNumeric(strReturnValue) = True AndAlso CSng(strReturnValue) > 0 Then
                toReturn.TopOffset = CSng(strReturnValue)
            End If
        End If

        strReturnValue = Nothing
        strReturnValue = SourceWindowset.LookupAttribute("10", CurrentTipToTipMeasurement.ToString, "Bottom Offset", strProductSeries)
        If Len(strReturnValue) > 0 AndAlso IsNumeric(strReturnValue) = True AndAlso CSng(strReturnValue) > 0 Then
            toReturn.BottomOffset = CSng(strReturnValue)
        Else
            strReturnValue = SourceWindowset.LookupAttribute("10", CurrentTipToTipMeasurement.ToString, "Bottom Offset", "Default")
            If Len(strReturnValue) > 0 AndAlso IsNumeric(strReturnValue) = True AndAlso CSng(strReturnValue) > 0 Then
                toReturn.BottomOffset = CSng(strReturnValue)
            End If
        End If

        strReturnValue = Nothing
        Return toReturn
    End Function

    ''' <summary>
    ''' Adds one entry for each tip to tip type the windowset shows; Dictionary.Add throws if the
    ''' base result already holds the same key.
    ''' </summary>
    Public Overrides Function GetAvailableTipToTipMeasurementTypes(ByVal SourceWindowset As WeltaRia.AWindowset) As System.Collections.Generic.Dictionary(Of String, Boolean)
        Dim dReturnVal As Dictionary(Of String, Boolean) = MyBase.GetAvailableTipToTipMeasurementTypes(SourceWindowset)

        If SourceWindowset.TipToTipROVisible = True Then dReturnVal.Add("Rough Opening", True)
        If SourceWindowset.TipToTipBrickMouldVisible = True Then dReturnVal.Add("Brickmould", True)
        If SourceWindowset.TipToTipGlassVisible = True Then dReturnVal.Add("Glass", True)
        If SourceWindowset.TipToTipInsideJambVisible = True Then dReturnVal.Add("Inside Jamb", True)
        If SourceWindowset.TipToTipMasonryVisible = True Then dReturnVal.Add("Masonry", True)

        ' With more than one windowset in the parent group, tip to tip is switched off on this
        ' windowset, while the dictionary built above is still returned unchanged.
        If Not SourceWindowset.ParentWindowGroup Is Nothing Then
            If Not SourceWindowset.ParentWindowGroup.WindowSets Is Nothing Then
                If SourceWindowset.ParentWindowGroup.WindowSets.Count > 1 Then
                    SourceWindowset.TipToTipVisible = False
                End If
            End If
        End If

        Return dReturnVal
    End Function

    ''' <summary>
    ''' The hiding runs before the base filtering so that whatever the base then sets has the last
    ''' word; run after it, this loop would undo the base's choices.
    ''' </summary>
    Public Overrides Sub StandardWindowDimensionFiltering(ByVal SourceWindowset As AWindowset, ByVal SourceWindow As AWindow)
        Dim curDimension As Dimension

        'first, set the visibility of the ABM, SBM, Quote dimensions to false (individually)
        For Each curDimension In SourceWindow.Dimensions
            SetWindowDimensionAvailabilityStandard(SourceWindowset.GrowSize, curDimension, False)
        Next curDimension

        MyBase.StandardWindowDimensionFiltering(SourceWindowset, SourceWindow)

    End Sub

    ''' <summary>
    ''' Runs after the base filtering and walks every window of the windowset, not only SourceWindow
    ''' or SourceSubUnit, so the base cannot show these dimensions again.
    ''' </summary>
    Public Overrides Sub StandardGlassSubUnitDimenesionFiltering(SourceWindowset As AWindowset, SourceWindow As AWindow, SourceSubUnit As AWindow)
        MyBase.StandardGlassSubUnitDimenesionFiltering(SourceWindowset, SourceWindow, SourceSubUnit)
        Dim oW As Window
        For Each oW In SourceWindowset.Windows
            RemoveInvalidGlassDimension(oW)
        Next
    End Sub

    Private Sub RemoveInvalidGlassDimension(oW As Window)
        Dim oD As Dimension
        For Each oD In oW.Dimensions
            ' Hides any dimension whose backend name contains "Glass" (case-sensitive) and whose
            ' value is zero or negative, e.g. a "Glass Width" of 0; the recursion below applies
            ' the same test to each sub unit at every depth.
            If oD.BackendName.Contains("Glass") And oD.Value <= 0 Then oD.Visible = False
        Next
        Dim oSw As Window
        For Each oSw In oW.SubUnits
            RemoveInvalidGlassDimension(oSw)
        Next
    End Sub

    ''' <summary>
    ''' Once the base has filled the windows, bay and bow windowsets have their calculation
    ''' properties rebuilt from the "Overall Frame Height" and "Overall Frame Width" dimensions and
    ''' applied back; other configurations are left as the base filled them.
    ''' </summary>
    Public Overrides Sub AfterWindowSetFillWindows(windowset As AWindowset)
        MyBase.AfterWindowSetFillWindows(windowset)
        Select Case windowset.ProductConfiguration
            Case ProductConfigurations.Bay
                Dim bcp As New BayCalculationProperties(windowset)
                bcp.OverallFrameHeight = windowset.Dimensions("Overall Frame Height").Value
                bcp.OverallFrameWidth = windowset.Dimensions("Overall Frame Width").Value
                bcp.ApplyPropertiesToWindowset(windowset)
            Case ProductConfigurations.Bow
                Dim bcp As New BowCalculationProperties(windowset)
                bcp.OverallFrameHeight = windowset.Dimensions("Overall Frame Height").Value
                bcp.OverallFrameWidth = windowset.Dimensions("Overall Frame Width").Value
                bcp.ApplyPropertiesToWindowset(windowset)
        End Select
    End Sub





End Class
