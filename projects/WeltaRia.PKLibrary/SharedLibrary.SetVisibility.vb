' Shared helpers for question visibility, bay/bow and garden window sizing, and drawing geometry.
' The SetVisibility overloads check that the named question group, question or dimension exists
' and then hand off to a narrower overload. The window helpers read layout questions and sum
' window and mull widths across chosen locations. GetDrawingOffset reads one named value from an
' offset list. GetWindowDrawingOffsets fills that list through a caller-supplied cache, backed by
' a single database query and a fixed fallback search. The remaining methods work out line angles,
' load DXF files into prime containers, move or build layers of lines and arcs, split arcs into
' chords, and select the components that bound a region formed by several lines and arcs.
Option Explicit On
Imports ZALDETIA.DataModel
Imports ZALDETIA.DataServices
Imports ZALDETIA.ComponentServices
Imports System.IO
Imports ZALDETIA.Compass.CommonLibrary


Partial Public Class SharedLibrary
    Inherits VSAPKLibrary

    Partial Public Class QnAHelpers
#Region "SetVisibility"
        ''' <summary>
        ''' Resolves a question by name within a group and hands it, with the answer name and flag,
        ''' to the question-level overload; if QuestionExists reports no such question, nothing is
        ''' changed.
        ''' </summary>
        Public Overloads Shared Sub SetVisibility(ByVal SourceQuestionGroup As QuestionGroup, ByVal QuestionName As String, ByVal AnswerName As String, ByVal Visible As Boolean)
            If QuestionExists(SourceQuestionGroup, QuestionName) Then SetVisibility(SourceQuestionGroup.Questions(QuestionName), AnswerName, Visible)
        End Sub
        ''' <summary>
        ''' Resolves the named question group on the window and continues through the group-level
        ''' overload above. The existence check is given the group returned by the name lookup, and
        ''' that same lookup is then passed on.
        ''' </summary>
        Public Overloads Shared Sub SetVisibility(ByVal SourceWindow As AWindow, ByVal QuestionGroupName As String, ByVal QuestionName As String, ByVal AnswerName As String, ByVal Visible As Boolean)
            If QuestionGroupExists(SourceWindow.QuestionGroups(QuestionGroupName)) Then SetVisibility(SourceWindow.QuestionGroups(QuestionGroupName), QuestionName, AnswerName, Visible)
        End Sub
        ''' <summary>
        ''' Dimension counterpart of the overloads above: the named dimension on the window group is
        ''' checked with DimensionExists and, only if present, passed on with the answer name and
        ''' flag.
        ''' </summary>
        Public Overloads Shared Sub SetVisibility(ByVal SourceWindowGroup As AWindowGroup, ByVal DimensionName As String, ByVal AnswerName As String, ByVal Visible As Boolean)
            If DimensionExists(SourceWindowGroup, DimensionName) Then SetVisibility(SourceWindowGroup.Dimensions(DimensionName), AnswerName, Visible)
        End Sub
#End Region
    End Class

    ''' <summary>
    ''' Stateless sizing helpers for bay, bow and garden window sets; every value comes from the
    ''' windowset passed in.
    ''' </summary>
    Public Class BayBowGWHelpers
#Region "Garden Window"
        ''' <summary>
        ''' Get the number of Transom for the garden window configuration.
        ''' </summary>
        ''' <param name="windowset">The windowset to query question group.</param>
        ''' <returns>Number of transoms. Default: 1</returns>
        ''' <remarks></remarks>
        Public Shared Function GetGardenWindowTransomCount(ByVal windowset As AWindowset) As Integer
            ' Garden window configurations never return less than 1. The result is 1 when the
            ' layout question is missing or its value is zero or negative. Any other configuration
            ' returns 0, so callers can tell the two cases apart. A positive value is returned
            ' through the Integer result, so a fractional value is rounded by VB's implicit
            ' conversion (half to even, so 2.5 becomes 2).
            If windowset.ProductConfiguration = ProductConfigurations.GW Then
                ' The lookup is treated as Nothing when the layout question is absent, and it is
                ' repeated for the value test and for the return.
                If Not IsNothing(windowset.LayoutQuestions.Item("Garden Window Transom Count")) Then
                    If windowset.LayoutQuestions.Item("Garden Window Transom Count").CurrentFloatValue > 0 Then
                        Return windowset.LayoutQuestions.Item("Garden Window Transom Count").CurrentFloatValue
                    End If
                End If
                Return 1
            Else
                ' not a garden window config
                Return 0
            End If
        End Function
#End Region
#Region "Get Window Width by Location"
        ''' <summary>
        ''' Get total width of the windows in the locations provided when the bow/bay window uses 3 window sizes.
        ''' </summary>
        ''' <param name="SourceWindowset">Windowset to query widths.</param>
        ''' <param name="listLocations">Locations to query.</param>
        ''' <returns>The total width in horizontal mulls between the 3 windows as float.</returns>
        ''' <remarks>Method assumes all windows are the same width</remarks>
        Public Shared Function GetWidthByLocation(ByVal SourceWindowset As AWindowset, ByVal listLocations As List(Of WeltaRia.StandardWindowLocations)) As Double
            ' Sums are kept in Single and widened to Double only on return.
            Dim dblValue As Single = 0
            Dim dblRightMatchMull As Single = 0
            ' Every window is compared with every listed location, so a location listed twice adds
            ' its window and mull twice. An empty list or no matches gives 0.
            For Each win As AWindow In SourceWindowset.Windows
                For Each loc As WeltaRia.StandardWindowLocations In listLocations
                    If win.WindowLocation = loc Then
                        ' A matching window always adds its own width. Its right mull is added as
                        ' well when one is attached.
                        dblValue += win.Width
                        If Not win.RightMull Is Nothing Then
                            ' A RightCorner mull is added but never remembered, so it is never
                            ' subtracted at the end.
                            If loc = StandardWindowLocations.RightCorner Then
                                dblValue += win.RightMull.Width
                            Else
                                ' Keeps only the mull of the most recently enumerated matching
                                ' window that is not RightCorner. This single value is taken off
                                ' at the end.
                                dblRightMatchMull = win.RightMull.Width
                                dblValue += win.RightMull.Width
                            End If
                        End If

                    End If
                Next
            Next
            ' Drops one trailing mull so that only the mulls between the chosen windows count.
            ' Example: two listed non-RightCorner windows of width 30 and 40, each with a 2 mull,
            ' give 30+2+40+2 = 74; subtracting the last remembered mull (2) gives 72.
            dblValue -= dblRightMatchMull
            Return dblValue
        End Function

        ''' <summary>
        ''' Get total width of the horizontal mulls in the locations provided when the bow/bay window uses 3 window sizes.
        ''' </summary>
        ''' <param name="SourceWindowset">Windowset to query widths.</param>
        ''' <param name="listLocations">Locations to query.</param>
        ''' <returns>The total width in horizontal mulls between the 3 windows as float.</returns>
        ''' <remarks></remarks>
        Public Shared Function GetMullWidthByLocation(ByVal SourceWindowset As AWindowset, ByVal listLocations As List(Of WeltaRia.StandardWindowLocations)) As Double
            ' Same traversal as GetWidthByLocation, but window widths are ignored and only
            ' attached right mulls are summed.
            Dim dblValue As Single = 0
            Dim dblRightMatchMull As Single = 0
            For Each win As AWindow In SourceWindowset.Windows
                For Each loc As WeltaRia.StandardWindowLocations In listLocations
                    If win.WindowLocation = loc Then
                        If Not win.RightMull Is Nothing Then
                            ' The empty branch means a RightCorner mull is summed but not
                            ' remembered. Every other matched mull overwrites dblRightMatchMull.
                            If loc = StandardWindowLocations.RightCorner Then
                            Else
                                dblRightMatchMull = win.RightMull.Width
                            End If
                            ' Every matched window with a right mull adds its width, whatever the
                            ' location.
                            dblValue += win.RightMull.Width
                        End If
                    End If
                Next
            Next
            ' Example: matched windows enumerated with mulls 2 then 3 (neither at RightCorner) sum
            ' to 5. The last remembered mull is 3, so the result is 2. A single matched
            ' non-RightCorner window therefore gives 0.
            dblValue -= dblRightMatchMull
            Return dblValue
        End Function

#End Region

    End Class

    Partial Public Class DrawingHelpers
        Inherits VSACommon
#Region "Drawing Offsets"
        ''' <summary>
        ''' Retrieves the value for an offset.
        ''' </summary>
        ''' <param name="window">AWindow</param>
        ''' <param name="OffsetBackendName">Name of the offset.</param>
        ''' <param name="DefaultValue">Value returned if offset is not found.</param>
        ''' <param name="lOffsets">DrawingOffsetList</param>
        ''' <param name="OffsetCache">ZALDETIACacheGeneric(Of String, DrawingOffsetList)</param>
        ''' <returns>Float: Offset value, DefaultValue if no value found.</returns>
        ''' <remarks></remarks>
        Public Shared Function GetDrawingOffset(ByVal window As AWindow, _
                                         ByVal OffsetBackendName As String, _
                                         ByVal DefaultValue As Single, _
                                         ByRef lOffsets As DrawingOffsetList, _
                                         ByRef OffsetCache As ZALDETIACacheGeneric(Of String, DrawingOffsetList)) As Single
            ' The caller's default survives if no offset list can be obtained or no entry carries
            ' the requested name.
            Dim dblValue As Single = DefaultValue
            ' lOffsets is ByRef, so a list fetched here is written back to the caller's variable.
            ' Repeated calls with the same variable then skip both the cache and the database.
            If lOffsets Is Nothing Then
                lOffsets = GetWindowDrawingOffsets(window, OffsetCache)
            End If

            ' Parsed as (lOffsets Is Nothing) = False, meaning the list exists.
            If lOffsets Is Nothing = False Then
                ' Only the first entry matching the backend name is used; any later entries with
                ' the same name are ignored.
                Dim oOffset As DrawingOffset = lOffsets.FirstMatch(OffsetBackendName)
                If Not oOffset Is Nothing Then
                    dblValue = oOffset.Value
                End If
            End If

            Return dblValue
        End Function
        ''' <summary>
        ''' Retrieves the drawing offsets for the window object provided.
        ''' </summary>
        ''' <param name="window">AWindow</param>
        ''' <param name="OffsetCache">ZALDETIACacheGeneric(Of String, DrawingOffsetList)</param>
        ''' <returns>DrawingOffsetList</returns>
        ''' <remarks></remarks>
        Public Shared Function GetWindowDrawingOffsets(ByVal window As AWindow, _
                                                       ByRef OffsetCache As ZALDETIACacheGeneric(Of String, DrawingOffsetList)) As DrawingOffsetList
            ' Each of the five window attributes is paired with a fallback value (0, or None for
            ' the configuration). The search below substitutes a fallback whenever the exact value
            ' finds nothing.
            Dim intSeriesID As Integer = window.SeriesID
            Dim intSeriesIDFallBack As Integer = 0
            Dim ptProductType As ProductTypes = window.ProductType
            Dim ptProductTypeFallBack As ProductTypes = 0
            Dim ptBaseProductType As ProductTypes = window.BaseProductType
            Dim ptBaseProductTypeFallBack As ProductTypes = 0
            Dim wtShape As WindowTypes = window.Shape
            Dim wtShapeFallBack As WindowTypes = 0
            Dim pcConfiguration As ProductConfigurations = window.ProductConfiguration
            Dim pcConfigurationFallBack As ProductConfigurations = ProductConfigurations.None
            ' The cache key uses only the exact attribute values, each separated by "|". Whatever
            ' fallback subset is finally chosen is stored under the window's own key. Later
            ' windows with the same attributes get that result without repeating the search.
            Dim strKey As String = CType(intSeriesID, String) & "|" & CType(ptProductType, String) & "|" & CType(ptBaseProductType, String) & "|" & CType(wtShape, String) & "|" & CType(pcConfiguration, String)
            'Here if the offsets have not been cached we will go to the DB to
            'get the exact offset, or if not found a list of offsets for a like
            'product type.
            'This way we do not need an extra trip to the DB and can still
            'use a like value for offsets.
            Dim lOffsets As DrawingOffsetList = OffsetCache.GetData(strKey)

            ' A cache hit returns at once. The code treats a Nothing result from GetData as a
            ' miss.
            If lOffsets Is Nothing = False Then
                Return lOffsets
            Else
                ' One database call, with the exact values, supplies every candidate. Each later
                ' attempt is a filtered subset of this list.
                Dim dolNoSeries As DrawingOffsetList = window.DataAccess.GetDrawingOffsets(intSeriesID, ptProductType, wtShape, ptBaseProductType, pcConfiguration)
                ' dolSeries holds the entries for the window's own series, and dolSeriesNoMatch
                ' those stored under series 0. Attempts that relax the series draw from the second
                ' list.
                Dim dolSeries As DrawingOffsetList = dolNoSeries.SubSetBySeries(intSeriesID)
                Dim dolSeriesNoMatch As DrawingOffsetList = dolNoSeries.SubSetBySeries(intSeriesIDFallBack)

                ' The first attempt requires an exact match on all five attributes. Every later
                ' attempt runs only while the previous one came back empty, so the first non-empty
                ' subset wins.
                lOffsets = dolNoSeries.SubSet(intSeriesID, ptProductType, wtShape, ptBaseProductType, pcConfiguration)
                If lOffsets.Count = 0 Then
                    ' Single relaxations come next, in a fixed priority: configuration, shape,
                    ' base product type, product type, then series. For example, an entry for the
                    ' window's own series with shape 0 is found at the shape step, ahead of a
                    ' series-0 entry with the exact shape. Configuration steps are skipped when
                    ' the configuration is already None. Any other attribute already at its
                    ' fallback just repeats an earlier, empty query.
                    If pcConfiguration <> pcConfigurationFallBack Then lOffsets = dolSeries.SubSet(intSeriesID, ptProductType, wtShape, ptBaseProductType, pcConfigurationFallBack)
                    If lOffsets.Count = 0 Then
                        lOffsets = dolSeries.SubSet(intSeriesID, ptProductType, wtShapeFallBack, ptBaseProductType, pcConfiguration)
                        If lOffsets.Count = 0 Then
                            lOffsets = dolSeries.SubSet(intSeriesID, ptProductType, wtShape, ptBaseProductTypeFallBack, pcConfiguration)
                            If lOffsets.Count = 0 Then
                                lOffsets = dolSeries.SubSet(intSeriesID, ptProductTypeFallBack, wtShape, ptBaseProductType, pcConfiguration)
                                If lOffsets.Count = 0 Then
                                    lOffsets = dolSeriesNoMatch.SubSet(intSeriesIDFallBack, ptProductType, wtShape, ptBaseProductType, pcConfiguration)
                                    If lOffsets.Count = 0 Then
                                        If pcConfiguration <> pcConfigurationFallBack Then
                                            ' Pairs that include the configuration: configuration
                                            ' with shape, then with base product type, then with
                                            ' product type, then with series.
                                            lOffsets = dolSeries.SubSet(intSeriesID, ptProductType, wtShapeFallBack, ptBaseProductType, pcConfigurationFallBack)
                                            If lOffsets.Count = 0 Then
                                                lOffsets = dolSeries.SubSet(intSeriesID, ptProductType, wtShape, ptBaseProductTypeFallBack, pcConfigurationFallBack)
                                                If lOffsets.Count = 0 Then
                                                    lOffsets = dolSeries.SubSet(intSeriesID, ptProductTypeFallBack, wtShape, ptBaseProductType, pcConfigurationFallBack)
                                                    If lOffsets.Count = 0 Then
                                                        lOffsets = dolSeriesNoMatch.SubSet(intSeriesIDFallBack, ptProductType, wtShape, ptBaseProductType, pcConfigurationFallBack)
                                                    End If
                                                End If
                                            End If
                                        End If
                                        If lOffsets.Count = 0 Then
                                            ' Pairs that keep the exact configuration: shape with
                                            ' base, product type with shape, series with shape,
                                            ' product type with base, series with base, and lastly
                                            ' series with product type.
                                            lOffsets = dolSeries.SubSet(intSeriesID, ptProductType, wtShapeFallBack, ptBaseProductTypeFallBack, pcConfiguration)
                                            If lOffsets.Count = 0 Then
                                                lOffsets = dolSeries.SubSet(intSeriesID, ptProductTypeFallBack, wtShapeFallBack, ptBaseProductType, pcConfiguration)
                                                If lOffsets.Count = 0 Then
                                                    lOffsets = dolSeriesNoMatch.SubSet(intSeriesIDFallBack, ptProductType, wtShapeFallBack, ptBaseProductType, pcConfiguration)
                                                    If lOffsets.Count = 0 Then
                                                        lOffsets = dolSeries.SubSet(intSeriesID, ptProductTypeFallBack, wtShape, ptBaseProductTypeFallBack, pcConfiguration)
                                                        If lOffsets.Count = 0 Then
                                                            lOffsets = dolSeriesNoMatch.SubSet(intSeriesIDFallBack, ptProductType, wtShape, ptBaseProductTypeFallBack, pcConfiguration)
                                                            If lOffsets.Count = 0 Then
                                                                lOffsets = dolSeriesNoMatch.SubSet(intSeriesIDFallBack, ptProductTypeFallBack, wtShape, ptBaseProductType, pcConfiguration)
                                                                If lOffsets.Count = 0 Then
                                                                    If pcConfiguration <> pcConfigurationFallBack Then
                                                                        ' Triples that include the configuration, in the
                                                                        ' same priority order as the pairs: shape and base,
                                                                        ' product type and shape, series and shape, product
                                                                        ' type and base, series and base, and series and
                                                                        ' product type.
                                                                        lOffsets = dolSeries.SubSet(intSeriesID, ptProductType, wtShapeFallBack, ptBaseProductTypeFallBack, pcConfigurationFallBack)
                                                                        If lOffsets.Count = 0 Then
                                                                            lOffsets = dolSeries.SubSet(intSeriesID, ptProductTypeFallBack, wtShapeFallBack, ptBaseProductType, pcConfigurationFallBack)
                                                                            If lOffsets.Count = 0 Then
                                                                                lOffsets = dolSeriesNoMatch.SubSet(intSeriesIDFallBack, ptProductType, wtShapeFallBack, ptBaseProductType, pcConfigurationFallBack)
                                                                                If lOffsets.Count = 0 Then
                                                                                    lOffsets = dolSeries.SubSet(intSeriesID, ptProductTypeFallBack, wtShape, ptBaseProductTypeFallBack, pcConfigurationFallBack)
                                                                                    If lOffsets.Count = 0 Then
                                                                                        lOffsets = dolSeriesNoMatch.SubSet(intSeriesIDFallBack, ptProductType, wtShape, ptBaseProductTypeFallBack, pcConfigurationFallBack)
                                                                                        If lOffsets.Count = 0 Then
                                                                                            lOffsets = dolSeriesNoMatch.SubSet(intSeriesIDFallBack, ptProductTypeFallBack, wtShape, ptBaseProductType, pcConfigurationFallBack)
                                                                                        End If
                                                                                    End If
                                                                                End If
                                                                            End If
                                                                        End If
                                                                    End If
                                                                    If lOffsets.Count = 0 Then
                                                                        ' Triples with the exact configuration: product
                                                                        ' type, shape and base; series, shape and base;
                                                                        ' series, product type and shape; series, product
                                                                        ' type and base.
                                                                        lOffsets = dolSeries.SubSet(intSeriesID, ptProductTypeFallBack, wtShapeFallBack, ptBaseProductTypeFallBack, pcConfiguration)
                                                                        If lOffsets.Count = 0 Then
                                                                            lOffsets = dolSeriesNoMatch.SubSet(intSeriesIDFallBack, ptProductType, wtShapeFallBack, ptBaseProductTypeFallBack, pcConfiguration)
                                                                            If lOffsets.Count = 0 Then
                                                                                lOffsets = dolSeriesNoMatch.SubSet(intSeriesIDFallBack, ptProductTypeFallBack, wtShapeFallBack, ptBaseProductType, pcConfiguration)
                                                                                If lOffsets.Count = 0 Then
                                                                                    lOffsets = dolSeriesNoMatch.SubSet(intSeriesIDFallBack, ptProductTypeFallBack, wtShape, ptBaseProductTypeFallBack, pcConfiguration)
                                                                                    If lOffsets.Count = 0 Then
                                                                                        If pcConfiguration <> pcConfigurationFallBack Then
                                                                                            ' Four relaxed attributes including the
                                                                                            ' configuration: the configuration and every other
                                                                                            ' attribute except the series, then except the
                                                                                            ' product type, then except the base, then except
                                                                                            ' the shape.
                                                                                            lOffsets = dolSeries.SubSet(intSeriesID, ptProductTypeFallBack, wtShapeFallBack, ptBaseProductTypeFallBack, pcConfigurationFallBack)
                                                                                            If lOffsets.Count = 0 Then
                                                                                                lOffsets = dolSeriesNoMatch.SubSet(intSeriesIDFallBack, ptProductType, wtShapeFallBack, ptBaseProductTypeFallBack, pcConfigurationFallBack)
                                                                                                If lOffsets.Count = 0 Then
                                                                                                    lOffsets = dolSeriesNoMatch.SubSet(intSeriesIDFallBack, ptProductTypeFallBack, wtShapeFallBack, ptBaseProductType, pcConfigurationFallBack)
                                                                                                    If lOffsets.Count = 0 Then
                                                                                                        lOffsets = dolSeriesNoMatch.SubSet(intSeriesIDFallBack, ptProductTypeFallBack, wtShape, ptBaseProductTypeFallBack, pcConfigurationFallBack)
                                                                                                    End If
                                                                                                End If
                                                                                            End If
                                                                                        End If
                                                                                        If lOffsets.Count = 0 Then
                                                                                            ' Last resort: every attribute but the configuration
                                                                                            ' relaxed, then all five. If even this is empty, the
                                                                                            ' empty list is cached and returned, and later calls
                                                                                            ' receive it straight from the cache.
                                                                                            lOffsets = dolSeriesNoMatch.SubSet(intSeriesIDFallBack, ptProductTypeFallBack, wtShapeFallBack, ptBaseProductTypeFallBack, pcConfiguration)
                                                                                            If lOffsets.Count = 0 Then
                                                                                                lOffsets = dolSeriesNoMatch.SubSet(intSeriesIDFallBack, ptProductTypeFallBack, wtShapeFallBack, ptBaseProductTypeFallBack, pcConfigurationFallBack)
                                                                                            End If
                                                                                        End If
                                                                                    End If
                                                                                End If
                                                                            End If
                                                                        End If
                                                                    End If
                                                                End If
                                                            End If
                                                        End If
                                                    End If
                                                End If
                                            End If
                                        End If
                                    End If
                                End If
                            End If
                        End If
                    End If
                End If

                'Add rotine.
                OffsetCache.AddData(lOffsets, strKey)
                ' The list just cached is returned whether or not any tier matched.
                Return lOffsets
            End If
        End Function

#End Region
#Region "Angles"
        ''' <summary>
        ''' Returns the angle (in radians) for the given vector.
        ''' </summary>
        ''' <param name="oLine">LineSegment</param>
        ''' <returns>Double</returns>
        ''' <remarks></remarks>
        Public Shared Function GetAngle(ByVal oLine As LineSegment) As Double
            ' Delegates to the coordinate overload using the segment's start and end points.
            GetAngle = GetAngle(oLine.StartX, oLine.StartY, oLine.EndX, oLine.EndY)
        End Function

        ''' <summary>
        ''' Returns the angle (in radians) for the given vector.
        ''' </summary>
        ''' <param name="oGB">GrilleBar</param>
        ''' <returns>Double</returns>
        ''' <remarks></remarks>
        Public Shared Function GetAngle(ByVal oGB As GrilleBar) As Double
            ' Uses the bar's drawn coordinates (DrawStartX/Y, DrawEndX/Y), not any other stored
            ' position.
            GetAngle = GetAngle(oGB.DrawStartX, oGB.DrawStartY, oGB.DrawEndX, oGB.DrawEndY)
        End Function

        ''' <summary>
        ''' Returns the angle (in radians) for the given vector.
        ''' </summary>
        ''' <param name="TempStartX">Single</param>
        ''' <param name="TempStartY">Single</param>
        ''' <param name="TempEndX">Single</param>
        ''' <param name="TempEndY">Single</param>
        ''' <returns>Double</returns>
        ''' <remarks></remarks>
        Public Shared Function GetAngle(ByVal TempStartX As Single, ByVal TempStartY As Single, ByVal TempEndX As Single, ByVal TempEndY As Single) As Double
            'Get the angle between 0 and 2pi for a line.
            Dim dblValue As Double
            ' Points whose X values agree to 8 decimal places count as vertical. This keeps the
            ' slope division below away from zero. Upward lines give pi/2 and all others give
            ' 3pi/2, including a zero-length line.
            If Math.Round(TempStartX, 8) = Math.Round(TempEndX, 8) Then 'Same X
                If TempStartY < TempEndY Then
                    dblValue = Math.PI / 2
                Else
                    dblValue = Math.PI * 3 / 2
                End If
            Else
                ' The reference angle always lies in 0..pi/2 because the slope is taken as an
                ' absolute value. The direction tests below then place it in its quadrant.
                dblValue = Math.Atan(Math.Abs((TempStartY - TempEndY) / (TempStartX - TempEndX)))
                If TempStartX < TempEndX Then
                    If TempStartY < TempEndY Then
                        dblValue = dblValue
                    Else
                        ' Example: (0,1) to (1,0) has reference angle pi/4, so the result is 2pi -
                        ' pi/4 = 7pi/4. A horizontal line to the right lands here with 2pi - 0 =
                        ' 2pi.
                        dblValue = 2 * Math.PI - dblValue
                    End If
                Else
                    If TempStartY < TempEndY Then
                        dblValue = Math.PI - dblValue
                    Else
                        ' Example: (1,1) to (0,0) gives pi + pi/4 = 5pi/4. A horizontal line to
                        ' the left gives pi.
                        dblValue = Math.PI + dblValue
                    End If
                End If
            End If
            ' Reduces results of 2pi or more into range; in practice this turns the horizontal
            ' rightward case's 2pi into 0. The result always lies in [0, 2pi).
            Do Until dblValue < 2 * Math.PI
                dblValue -= 2 * Math.PI
            Loop
            Return dblValue
        End Function
#End Region
#Region "DXF Loading"

        ''' <summary>
        ''' Returns the prime containers produced by the DXF renderer. It returns Nothing when the
        ''' file is missing, when the renderer returns no items, or when any exception occurs on the
        ''' way.
        ''' </summary>
        Public Shared Function LoadDXFToPrimeContainer(ByVal dxfPath As String) As ArrayList
            Dim sr As StreamReader = Nothing
            Try
                Dim oFI As FileInfo = New FileInfo(dxfPath)
                If oFI.Exists Then
                    ' File.OpenText opens the file as UTF-8 text for the renderer to read.
                    sr = File.OpenText(dxfPath)
                    ' Note here that we have passed a file stream to the DXF renderer.
                    Dim dxf_primes As ArrayList = New ZALDETIA.Controls.RenderControl.DrawDXF.RenderDXF().RenderDXFDrawing(sr)
                    If dxf_primes IsNot Nothing AndAlso dxf_primes.Count > 0 Then
                        For Each _PC As ZALDETIA.Controls.RenderControl.Primes.PrimeContainer In dxf_primes
                            For Each _LC As ZALDETIA.Controls.RenderControl.Primes.LayerContainer In _PC.oLayers
                                For idx = 0 To _LC.oPrimes.Count - 1
                                    Dim _testPrime As ZALDETIA.Controls.RenderControl.Primes.ADrawItems = _LC.oPrimes(idx)
                                    If TypeOf (_testPrime) Is ZALDETIA.Controls.RenderControl.Primes.DrawArc Then
                                        Dim _testArc = CType(_testPrime, ZALDETIA.Controls.RenderControl.Primes.DrawArc)
                                    End If
                                Next
                            Next
                        Next
                        ' Closes the reader on success and clears the variable so the Finally
                        ' block does not close it a second time.
                        sr.Close()
                        sr = Nothing
                        Return dxf_primes
                    End If
                End If
            Catch ex As Exception
                ' We have an exception get out and do not start renderer.
                Return Nothing
            Finally
                ' Runs on every exit, including the Return inside Catch. The reader is closed
                ' whenever it was opened but not already closed on the success path.
                If sr IsNot Nothing Then sr.Close()
            End Try
            Return Nothing
        End Function

        ''' <summary>
        ''' Translates the prime container list by x,y.
        ''' </summary>
        ''' <param name="translationX"></param>
        ''' <param name="translationY"></param>
        ''' <param name="oLayers">ArrayList: Primes.LayerContainer</param>
        ''' <returns>ArrayList: Primes.LayerContainer</returns>
        ''' <remarks>This function only supports lines and arcs.</remarks>
        Public Shared Function TranslateLayers(ByVal translationX As Single, ByVal translationY As Single, ByVal oLayers As ArrayList) As ArrayList
            ' Builds a new list of layer containers with the same names. Only primes matched by
            ' the Select below are placed in them.
            Dim oReturnLayers As New ArrayList
            Dim oReturnLayer As ZALDETIA.Controls.RenderControl.Primes.LayerContainer

            For Each oLayer As ZALDETIA.Controls.RenderControl.Primes.LayerContainer In oLayers
                oReturnLayer = New ZALDETIA.Controls.RenderControl.Primes.LayerContainer(oLayer.sLayerName)
                For Each oPrime In oLayer.oPrimes
                    ' Matching uses the exact runtime type name. A derived type or any other prime
                    ' kind falls through without a case and is left out of the returned layer.
                    Select Case oPrime.GetType().ToString()
                        Case "ZALDETIA.Controls.RenderControl.Primes.DrawLine"
                            Dim oTempPrime As ZALDETIA.Controls.RenderControl.Primes.DrawLine = DirectCast(oPrime, ZALDETIA.Controls.RenderControl.Primes.DrawLine)
                            oTempPrime.X1 += translationX
                            oTempPrime.X2 += translationX
                            oTempPrime.Y1 += translationY
                            oTempPrime.Y2 += translationY
                            oReturnLayer.oPrimes.Add(oTempPrime)
                        Case "ZALDETIA.Controls.RenderControl.Primes.DrawArc"
                            Dim oTempPrime As ZALDETIA.Controls.RenderControl.Primes.DrawArc = DirectCast(oPrime, ZALDETIA.Controls.RenderControl.Primes.DrawArc)
                            ' Only the arc's center moves; any other arc values are not touched,
                            ' because a translation does not change them.
                            oTempPrime.CenterX += translationX
                            oTempPrime.CenterY += translationY
                            oReturnLayer.oPrimes.Add(oTempPrime)
                            ' Only skips to the next prime, since nothing follows the Select
                            ' within the loop.
                            Continue For
                    End Select
                Next
                oReturnLayers.Add(oReturnLayer)
            Next

            Return oReturnLayers
        End Function
#End Region

        ''' <summary>
        ''' Generates a PK LayerContainer from an array of IComponents.
        ''' </summary>
        ''' <param name="LayerName">String: Name of layer to create.</param>
        ''' <param name="SourceComponents">IComponent()</param>
        ''' <returns>ZALDETIA.Controls.RenderControl.Primes.LayerContainer</returns>
        ''' <remarks>At the time of creating this method GetPrimeList in IComponent had not been implemented.</remarks>
        Public Shared Function GenerateGenericLayer(ByVal LayerName As String, ByVal SourceComponents() As IComponent) As ZALDETIA.Controls.RenderControl.Primes.LayerContainer
            ' A single named layer collects lines and arcs from every component's
            ' GenerateGeneralPrimeList. It is matched by exact type name, like TranslateLayers.
            Dim oLayer As New ZALDETIA.Controls.RenderControl.Primes.LayerContainer(LayerName)

            For Each comp In SourceComponents
                For Each oPrime In comp.GenerateGeneralPrimeList
                    Select Case oPrime.GetType().ToString
                        Case "ZALDETIA.Controls.RenderControl.Primes.DrawLine"
                            Dim oTempPrime As ZALDETIA.Controls.RenderControl.Primes.DrawLine = DirectCast(oPrime, ZALDETIA.Controls.RenderControl.Primes.DrawLine)
                            oLayer.AddPrime(oTempPrime)
                        Case "ZALDETIA.Controls.RenderControl.Primes.DrawArc"
                            Dim oTempPrime As ZALDETIA.Controls.RenderControl.Primes.DrawArc = DirectCast(oPrime, ZALDETIA.Controls.RenderControl.Primes.DrawArc)
                            oLayer.AddPrime(oTempPrime)
                        ' Any other prime type is dropped.
                        Case Else
                            Continue For
                    End Select
                Next
            Next

            Return oLayer
        End Function

        ''' <summary>
        ''' Splits an arc centered on the origin into FaceCount equal chords, each ending where the
        ''' next begins.
        ''' </summary>
        Public Shared Function ConvertRadiusLineToPolyLine(ByVal StartAngle As Double, ByVal SweepAngle As Double, ByVal Radius As Double, ByVal FaceCount As Integer) As LineComponent()
            Dim facets As New List(Of LineComponent)
            ' Because the sweep is taken as an absolute value, facets always advance from
            ' StartAngle toward larger angles, even for a negative sweep. Example: start 0, sweep
            ' pi/2, radius 10, FaceCount 2 gives a step of pi/4. The facets run (10,0) to
            ' (7.07,7.07) and (7.07,7.07) to (0,10).
            Dim offsetAngle = Math.Abs(SweepAngle) / FaceCount
            ' A FaceCount of zero or less skips the loop and returns an empty array. With zero,
            ' the Double division above yields Infinity rather than throwing.
            For idx = 0 To FaceCount - 1
                facets.Add(New LineComponent(New PointD(Math.Cos(StartAngle + offsetAngle * idx) * Radius, Math.Sin(StartAngle + offsetAngle * idx) * Radius), New PointD(Math.Cos(StartAngle + offsetAngle * (idx + 1)) * Radius, Math.Sin(StartAngle + offsetAngle * (idx + 1)) * Radius), False))

            Next
            Return facets.ToArray
        End Function

        ''' <summary>
        ''' Selects the input lines and arcs that bound the region common to all of them. Each line
        ''' is stretched to near-infinite length, every crossing point is gathered, and components
        ''' and crossings are kept only when GetPointOverlapParings counts them against every
        ''' boundary element. Surviving crossings are paired with the components through them, and
        ''' NewGetParedComponents builds the result.
        ''' </summary>
        Public Shared Function GetHalfPlanIntersectionComponents(ByVal TestComponents() As IComponent) As IComponent()
            Dim oResultComponentList As New List(Of IComponent)
            Dim oLines As New List(Of IComponent)
            Dim oIntersectionPoints As New List(Of PointD)
            Dim oPointCompParing As New List(Of PointComponentsParing)
            ' Keyed by the input component itself, so each instance may appear only once. Add
            ' throws if the same component is passed twice.
            Dim oTestLinesDict As New Dictionary(Of IComponent, PointD())

            Dim PointCount As Integer

            'create points for check to make sure the component passes on the correct half plan
            For Each comp As IComponent In TestComponents
                ' Only Line and Radius components get test points and boundary entries. Any other
                ' type has no dictionary entry, so the lookup in the filtering loop below throws
                ' for it.
                Select Case comp.ComponentType
                    Case ComponentTypes.Line
                        Dim oPointList As New List(Of PointD)

                        Dim vLine As New VectorComponent
                        vLine.GenerateFromStartPointEndPoint(comp.StartPoint, comp.EndPoint)

                        ' The loop runs just once, so each line gets a single test point: its
                        ' midpoint, half its length along its own direction from the start.
                        For idx = 1 To 1
                            vLine.Magnitude = CType(comp, LineComponent).Length / 2 * idx
                            oPointList.Add(vLine.GetDestinationPoint(comp.StartPoint))
                        Next
                        oTestLinesDict.Add(comp, oPointList.ToArray)
                    Case ComponentTypes.Radius
                        Dim oPointList As New List(Of PointD)

                        ' The arc is cut into two facets, and the end of every facet except the
                        ' last becomes a test point. With two facets that is one point, the end of
                        ' the first facet.
                        Dim oTempFacets() As LineComponent = CType(comp, RadiusComponent).ConvertToPolyLine(2)

                        For idx = 0 To UBound(oTempFacets) - 1
                            oPointList.Add(oTempFacets(idx).EndPoint)
                        Next
                        oTestLinesDict.Add(comp, oPointList.ToArray)
                End Select
                Select Case comp.ComponentType
                    Case ComponentTypes.Line
                        ' The stretched line is a new LineComponent stored only in oLines.
                        ' TestComponents keeps the original references, and those are what get
                        ' filtered and paired later.
                        Dim oLine As New LineComponent(CType(comp, LineComponent))
                        Dim oVector As New VectorComponent

                        oVector.GenerateFromStartPointEndPoint(oLine.StartPoint, oLine.EndPoint)
                        ' Moves the end point 10000 units further along the line. The reversed
                        ' direction (+pi) below moves the start 10000 units back. Example:
                        ' (0,0)-(1,0) becomes (-10000,0)-(10001,0).
                        oVector.GenerateFromMagnitudeAndDirection(10000, oVector.Direction)
                        oLine.EndPoint = oVector.GetDestinationPoint(oLine.EndPoint)

                        oVector.GenerateFromMagnitudeAndDirection(10000, oVector.Direction + Math.PI)
                        oLine.StartPoint = oVector.GetDestinationPoint(oLine.StartPoint)
                        oLines.Add(oLine)
                    Case ComponentTypes.Radius
                        Dim oRadius As RadiusComponent = CType(comp, RadiusComponent)
                        ' Arcs take part as they are; they are not extended.
                        oLines.Add(oRadius)
                End Select
            Next

            Dim oPoint As PointD
            For idx = 0 To oLines.Count - 1
                ' Each pair is tested in both orders. The 0.001 tolerance check on X and Y keeps
                ' one copy of each crossing point.
                For idxB = 0 To oLines.Count - 1
                    If idx <> idxB Then
                        For Each oPoint In oLines(idx).GetIntersectionPoints(oLines(idxB))
                            Dim blnFound As Boolean = False
                            For Each oTestPoint In oIntersectionPoints
                                If Math.Abs(oTestPoint.X - oPoint.X) < 0.001 And Math.Abs(oTestPoint.Y - oPoint.Y) < 0.001 Then
                                    blnFound = True
                                    Exit For
                                End If
                            Next
                            If Not blnFound Then oIntersectionPoints.Add(oPoint)
                        Next
                    End If
                Next
            Next

            ' The pass count is the number of boundary elements, one for each Line or Radius
            ' input.
            PointCount = oLines.Count
            Dim oIntersectionPointComps As New List(Of IComponent)

            For Each comp As IComponent In TestComponents
                Dim blnPass As Boolean = True
                For Each aOverlap In GetPointOverlapParings(oTestLinesDict(comp), oLines.ToArray)
                    ' A component survives only if every one of its test points returns a value
                    ' equal to that count.
                    If aOverlap.Value <> PointCount Then
                        blnPass = False
                        Exit For
                    End If
                Next
                If blnPass Then
                    oIntersectionPointComps.Add(comp)
                End If
            Next

            For Each aOverlapPoint In GetPointOverlapParings(oIntersectionPoints.ToArray, oLines.ToArray)
                ' Only crossing points whose value equals the full boundary count are paired with
                ' components.
                If aOverlapPoint.Value = PointCount Then
                    Dim oNewCompList As New List(Of IComponent)

                    For Each comp In oIntersectionPointComps
                        ' Candidates are the surviving components on which this crossing point
                        ' lies.
                        If comp.IsPointOnLine(aOverlapPoint.Key) Then
                            Dim blnFound As Boolean = False
                            For Each oTestComp In oNewCompList
                                ' Duplicates are judged by start and end points within 0.001. Arcs
                                ' must also share BrabeRen and Radius within the same tolerance.
                                ' At the first endpoint match of a different type or with
                                ' differing arc data, the scan stops and the component is added.
                                If Math.Abs(oTestComp.StartPoint.X - comp.StartPoint.X) < 0.001 And _
                                    Math.Abs(oTestComp.StartPoint.Y - comp.StartPoint.Y) < 0.001 And _
                                    Math.Abs(oTestComp.EndPoint.X - comp.EndPoint.X) < 0.001 And _
                                    Math.Abs(oTestComp.EndPoint.Y - comp.EndPoint.Y) < 0.001 Then
                                    If comp.ComponentType <> oTestComp.ComponentType Then
                                        Exit For
                                    End If
                                    Select Case comp.ComponentType
                                        Case ComponentTypes.Radius
                                            If Math.Abs(CType(comp, RadiusComponent).BrabeRen.X - CType(oTestComp, RadiusComponent).BrabeRen.X) < 0.001 And _
                                                Math.Abs(CType(comp, RadiusComponent).BrabeRen.Y - CType(oTestComp, RadiusComponent).BrabeRen.Y) < 0.001 Then
                                                If Math.Abs(CType(comp, RadiusComponent).Radius - CType(oTestComp, RadiusComponent).Radius) < 0.001 Then
                                                    blnFound = True
                                                Else
                                                    Exit For
                                                End If
                                            Else
                                                Exit For
                                            End If
                                        Case Else
                                            blnFound = True
                                    End Select
                                End If
                            Next
                            If Not blnFound Then
                                oNewCompList.Add(comp)
                            End If
                        End If
                    Next
                    ' Each qualifying crossing point is stored with its list of distinct
                    ' components. A point that no surviving component passes through is stored
                    ' with an empty list.
                    oPointCompParing.Add(New PointComponentsParing(aOverlapPoint.Key, oNewCompList))
                End If
            Next

            ' Final assembly is left to NewGetParedComponents. It receives the point/component
            ' pairings together with the stretched boundary elements.
            oResultComponentList.AddRange(NewGetParedComponents(oPointCompParing.ToArray, oLines.ToArray))
            Return oResultComponentList.ToArray
        End Function
    End Class

End Class
