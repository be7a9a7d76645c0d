' Draws a bay or bow window's plan (top) view, adds an overall frame-width dimension above it,
' sets the draw order of stile-and-rail glass details and grilles, caches query tables by SQL
' text, and saves and restores radius frame dimensions. DrawBowBaySection rotates one rectangle
' per window of the first window set, chains them end to end and puts each on a "Bow Bay Section"
' layer of that window. DrawBayBowOverallFrameWidth reads those layers back, so it only finds
' geometry after DrawBowBaySection has run. FillAttributeDataset, GetDataSet, FindProperty and
' AddToPropertyBag share the PropertyBag hashtable as a cache keyed by the SQL string.
' ResetFrameDimensionsForDimensionlines is meant to be called in pairs: first to stash values and
' blank them, then to restore them.
Partial Public Class WindowDrawing
    Inherits GeneratedScript_Drawing

    ''' <summary>
    ''' Measures the X span of the plan-view rectangles on each window's "Bow Bay Section" layer and
    ''' adds one horizontal dimension across that span, 5 units below the lowest dimension line
    ''' found on those layers. The dimension goes on a new "Dimensions" layer of SourceCommon.
    ''' </summary>
    Private Sub DrawBayBowOverallFrameWidth(ByRef oWindowSet As ParadigmPlus.AWindowset, ByRef SourceCommon As ParadigmPlus.AVSACommon)
        ' BayMinY starts at 0, so it only changes when a dimension line lies below zero. With no
        ' such line the check before the new dimension fails and nothing is added, even when
        ' rectangles were found.
        Dim BayMinY As Single = 0
        Dim BayMinX As Single = Single.MaxValue
        Dim BayMaxX As Single = Single.MinValue
        'find least amount of area between the beginning of the first Plan Profile Element Rectangle and the end of
        'the last Plan Profile Element Rectangle
        'Assumption, frame moves along flat X,Y (not rotated)!
        For Each window As ParadigmPlus.Window In oWindowSet.Windows
            ' Only layers with this exact name are read, which are the layers DrawBowBaySection
            ' creates for each window.
            Dim oLayer As ZALDETIA.Controls.RenderControl.Primes.LayerContainer = CommonConstants.GetLayerByName(window.oPC.oLayers, "Bow Bay Section")
            If Not oLayer Is Nothing Then
                For Each oPrime As Object In oLayer.oPrimes
                    If TypeOf oPrime Is ZALDETIA.Controls.RenderControl.Primes.DrawRegion Then
                        ' oPrime is declared As Object, so RegionItems, X1 and X2 below are
                        ' resolved late-bound at run time.
                        For Each oItem As ZALDETIA.Controls.RenderControl.Primes.DrawRegion.RegionItem In oPrime.RegionItems
                            If TypeOf oItem.oItem Is ZALDETIA.Controls.RenderControl.Primes.DrawRegion.RegionLine Then
                                ' Both ends of every line are compared, so the result does not
                                ' depend on which direction a line was drawn.
                                If oItem.oItem.X1 < BayMinX Then
                                    BayMinX = oItem.oItem.X1
                                End If
                                If oItem.oItem.X2 < BayMinX Then
                                    BayMinX = oItem.oItem.X2
                                End If
                                If oItem.oItem.X1 > BayMaxX Then
                                    BayMaxX = oItem.oItem.X1
                                End If
                                If oItem.oItem.X2 > BayMaxX Then
                                    BayMaxX = oItem.oItem.X2
                                End If
                            End If
                        Next
                    End If
                    ' Only the Y values of existing dimension lines set the height of the new
                    ' dimension. The rectangle lines affect only its X span.
                    If TypeOf oPrime Is ZALDETIA.Controls.RenderControl.Primes.DrawDimensionLine Then
                        If oPrime.Y1 < BayMinY Then BayMinY = oPrime.Y1
                        If oPrime.Y2 < BayMinY Then BayMinY = oPrime.Y2
                    End If
                Next
            End If
        Next
        'create straight distance dimension
        If BayMinY < 0 Then
            ' AdditionalWidth is the measured span minus the set width, so the end X below works
            ' out to BayMaxX. Example: BayMinX -2, BayMaxX 98 and Width 96 give AdditionalWidth 4
            ' and a line from -2 to 98.
            Dim AdditionalWidth As Single = BayMaxX - BayMinX - oWindowSet.Width
            ' The line sits 5 units below BayMinY. Its label is the window set's Width as text,
            ' not the measured span.
            Dim frameDimension As New ZALDETIA.Controls.RenderControl.Primes.DrawDimensionLine(BayMinX, CSng(BayMinY - 5.0), BayMinX + oWindowSet.Width + AdditionalWidth, CSng(BayMinY - 5.0), 0, CStr(oWindowSet.Width), 10, System.Drawing.Color.Black, "Arial", 0, ZALDETIA.Controls.RenderControl.Primes.DimensionOrientation.Horizontal, True)
            Dim layer As New ZALDETIA.Controls.RenderControl.Primes.LayerContainer("Dimensions")
            layer.AddPrime(frameDimension)
            ' The layer goes on SourceCommon, not on any single window, so it is drawn once for
            ' the whole unit.
            SourceCommon.oPC.oLayers.Add(layer)
        End If
    End Sub

    ''' <summary>
    ''' Function to draw the bay/bow top view
    ''' </summary>
    Protected Overrides Sub DrawBowBaySection(ByVal SourceCommon As ParadigmPlus.AVSACommon)

        ' Finds the deflection angle, builds a 5-unit-deep rectangle for each window of the first
        ' window set, rotates it, and chains each rectangle onto the end point of the one before
        ' it. It then centres the chain in X on half the total window width and gives each window
        ' its own "Bow Bay Section" layer. Nothing is drawn when no positive angle is found.
        Dim Angle As Double
        Dim AngleToMove As Double
        Dim i As Integer
        Dim LSeg As ParadigmPlus.LineSegment
        Dim oSegmentLists() As ParadigmPlus.SegmentList
        Dim oSeg As ParadigmPlus.ISegment
        Dim oProdConfig As ParadigmPlus.ProductConfigurations
        Dim MinX, MinY, MaxX, MaxY As Single
        Dim OverallMaxX, OverallMaxY As Single
        Dim LineMullX, LineMullY As Single
        Dim MoveX, MoveY As Single
        Dim oWin As ParadigmPlus.Window
        Dim StandardWindowLocation As ParadigmPlus.StandardWindowLocations
        Dim oPrime As ZALDETIA.Controls.RenderControl.Primes.DrawRegion

        StatusLogging.WriteSimpleLogMessage("<CommonDrawMe -> DrawBowBaySection>  Drawing Bay/Bow Plan View (Top View)")

        Dim TempWindow As ParadigmPlus.Window

        'Retrieving the Angle of Deflection property value from the window
        For Each TempWindow In SourceCommon.Windows
            ' A window's "Custom Angle of Deflection" is read only when its "Angle Of Deflection"
            ' item exists but is not positive. The first positive value found wins and is changed
            ' from degrees to radians.
            If Not TempWindow.Dimensions.Item("Angle Of Deflection") Is Nothing Then
                If TempWindow.Dimensions.Item("Angle Of Deflection").Value > 0 Then
                    Angle = TempWindow.Dimensions.Item("Angle Of Deflection").Value
                    Angle = Angle * System.Math.PI / 180
                    Exit For
                Else
                    If Not TempWindow.Dimensions.Item("Custom Angle of Deflection") Is Nothing Then
                        If TempWindow.Dimensions.Item("Custom Angle of Deflection").Value > 0 Then
                            Angle = TempWindow.Dimensions.Item("Custom Angle of Deflection").Value
                            Angle = Angle * System.Math.PI / 180
                            Exit For
                        End If
                    End If

                End If
            End If
        Next
        ' Falls back to the window sets, with the same precedence, when no window gave a positive
        ' angle.
        If Angle <= 0 Then
            For Each TempWindowSet As ParadigmPlus.Windowset In SourceCommon.WindowSets
                If Not TempWindowSet.Dimensions.Item("Angle Of Deflection") Is Nothing Then
                    If TempWindowSet.Dimensions.Item("Angle Of Deflection").Value > 0 Then
                        Angle = TempWindowSet.Dimensions.Item("Angle Of Deflection").Value
                        Angle = Angle * System.Math.PI / 180
                        Exit For
                    Else
                        If Not TempWindowSet.Dimensions.Item("Custom Angle of Deflection") Is Nothing Then
                            If TempWindowSet.Dimensions.Item("Custom Angle of Deflection").Value > 0 Then
                                Angle = TempWindowSet.Dimensions.Item("Custom Angle of Deflection").Value
                                Angle = Angle * System.Math.PI / 180
                                Exit For
                            End If
                        End If
                    End If
                End If
            Next
        End If

        ' Only the first window set's configuration is used. The loop below also draws only that
        ' set's windows.
        If SourceCommon.WindowSets.Count > 0 Then oProdConfig = SourceCommon.WindowSets(0).ProductConfiguration


        ' LSegX and LSegY are the running point where the next rectangle attaches. It starts at
        ' (0, -5).
        If Angle > 0 Then
            Dim LSegX As Single = 0
            Dim LSegY As Single = -5
            Dim WinCount As Integer = 0

            If Not SourceCommon Is Nothing Then
                If SourceCommon.WindowSets.Count > 0 Then
                    WinCount = SourceCommon.WindowSets(0).Windows.Count
                End If
            End If
            ' With WinCount 0 this gives an empty array, so every later loop over it is skipped.
            ReDim oSegmentLists((WinCount - 1))
            For i = 0 To WinCount - 1
                StandardWindowLocation = SourceCommon.WindowSets(0).Windows(i).WindowLocation
                LineMullX = 0
                LineMullY = 0
                ' A bay turns only its far-left and far-right units, by minus and plus Angle. A
                ' bow sets a start angle on the first window and adds Angle after each window. For
                ' any other configuration AngleToMove keeps its last value, which starts at 0.
                Select Case oProdConfig
                    Case ParadigmPlus.ProductConfigurations.BayProduct
                        Select Case StandardWindowLocation
                            Case ParadigmPlus.StandardWindowLocations.FarLeft
                                AngleToMove = -Angle
                            Case ParadigmPlus.StandardWindowLocations.FarRight
                                AngleToMove = Angle
                            Case Else
                                AngleToMove = 0.0R
                        End Select
                    Case ParadigmPlus.ProductConfigurations.BowProduct
                        If i = 0 Then
                            ' Bow start angles spread the panels evenly around 0. For 3 windows at
                            ' 10 degrees: -10, 0, 10. For 4 windows: -2*10 + 5 = -15, then -5, 5,
                            ' 15.
                            If WinCount Mod 2 = 0 Then
                                AngleToMove = CSng(-Angle * ((WinCount) / 2) + Angle / 2)
                            Else
                                AngleToMove = CSng(-Angle * ((CInt(WinCount) - 1) / 2))
                            End If
                        End If
                End Select
                If CSSharedFunctions.BB_DoOutsideFramesTouch(SourceCommon.WindowSets(0)) Then
                    oSegmentLists(i) = DrawRectangleSegments(0, 0, SourceCommon.WindowSets(0).Windows(i).Width, 5)
                    ' LineMullY and LineMullX are how far the rotated rectangle's 5-unit depth
                    ' edge shifts in Y and X. At 10 degrees, cos*5 = 4.924, so LineMullX = sqrt(25
                    ' - 4.924^2) = 0.868 and LineMullY = 5 - 4.924 = 0.076.
                    LineMullY = CSng(Math.Cos(AngleToMove) * 5)
                    LineMullX = CSng(Math.Sqrt(25 - (LineMullY ^ 2)))
                    LineMullY = CSng(5 - LineMullY)
                    ' Moving the rectangle to Y -5 to 0 before rotating makes it turn about its
                    ' top-left corner at the origin.
                    oSegmentLists(i) = MoveSegmentList(0, -5, oSegmentLists(i))
                    oSegmentLists(i) = RotateSegmentList(0, 0, AngleToMove, oSegmentLists(i))
                    ' Left units move right and right units move left by LineMullX, and both drop
                    ' by LineMullY. A location not listed here keeps the previous window's MoveX
                    ' and MoveY.
                    Select Case StandardWindowLocation
                        Case ParadigmPlus.StandardWindowLocations.Single
                            MoveX = LSegX
                            MoveY = LSegY
                        Case ParadigmPlus.StandardWindowLocations.FarLeft, ParadigmPlus.StandardWindowLocations.Left
                            MoveX = LSegX + LineMullX
                            MoveY = LSegY - LineMullY
                        Case ParadigmPlus.StandardWindowLocations.FarRight, ParadigmPlus.StandardWindowLocations.Right
                            MoveX = LSegX - LineMullX
                            MoveY = LSegY - LineMullY

                    End Select

                    oSegmentLists(i) = MoveSegmentList(MoveX, MoveY - 0, oSegmentLists(i))
                    ' The end point of the segment at index 1 becomes the next attach point. This
                    ' depends on the segment order DrawRectangleSegments produces.
                    oSeg = oSegmentLists(i).Item(1)
                    If oSeg.SegmentType = ParadigmPlus.SegmentTypes.LineSegment Then
                        LSeg = oSeg
                        If Not LSeg Is Nothing Then
                            Select Case StandardWindowLocation
                                Case ParadigmPlus.StandardWindowLocations.FarLeft, ParadigmPlus.StandardWindowLocations.Left
                                    LSegX = LSeg.EndX - LineMullX
                                Case ParadigmPlus.StandardWindowLocations.FarRight, ParadigmPlus.StandardWindowLocations.Right
                                    LSegX = LSeg.EndX + LineMullX
                                Case ParadigmPlus.StandardWindowLocations.Single
                                    LSegX = LSeg.EndX
                            End Select
                            ' LineMullY is added back so the next rectangle starts at the cursor's
                            ' undropped height.
                            LSegY = LSeg.EndY + LineMullY
                        End If
                    End If
                Else
                    ' When the outside frames do not touch, the next rectangle starts after a gap
                    ' equal to this window's right mull value. With no right mull there is no gap.
                    Dim RightMullValue As Single = 0
                    If Not SourceCommon.WindowSets(0).Windows(i).RightMull Is Nothing Then
                        RightMullValue = SourceCommon.WindowSets(0).Windows(i).RightMull.Value
                    End If

                    oSegmentLists(i) = DrawRectangleSegments(0, 0, SourceCommon.WindowSets(0).Windows(i).Width, 5)
                    oSegmentLists(i) = MoveSegmentList(0, -5, oSegmentLists(i))
                    oSegmentLists(i) = RotateSegmentList(0, 0, AngleToMove, oSegmentLists(i))
                    oSegmentLists(i) = MoveSegmentList(LSegX - 0, LSegY - 0, oSegmentLists(i))
                    oSeg = oSegmentLists(i).Item(1)
                    If oSeg.SegmentType = ParadigmPlus.SegmentTypes.LineSegment Then
                        LSeg = oSeg
                        If Not LSeg Is Nothing Then
                            LSegX = LSeg.EndX + RightMullValue
                            LSegY = LSeg.EndY
                        End If
                    End If


                End If

                'For Bow Products Change the Angle
                If oProdConfig = ParadigmPlus.ProductConfigurations.BowProduct Then
                    ' Runs after the window is placed, so each later bow panel turns Angle further
                    ' than the one before.
                    AngleToMove = AngleToMove + Angle
                End If
            Next


            Dim LeastMinY, LeastMinX As Single
            ' The minimums start at 100, so a view lying entirely above 100 is treated as if its
            ' minimum were 100.
            LeastMinX = 100
            LeastMinY = 100

            'Find the least x/y in order to normalize the plan top view to 0.0
            For i = 0 To UBound(oSegmentLists)
                SharedLibrary.CalcComLengthHelpers.GetOAValues(oSegmentLists(i), MinX, MinY, MaxX, MaxY)
                If LeastMinX > MinX Then LeastMinX = MinX
                If LeastMinY > MinY Then LeastMinY = MinY
                ' MinX + MaxX is used as each list's right edge, and the largest one across all
                ' windows is kept.
                If OverallMaxX < MinX + MaxX Then OverallMaxX = MinX + MaxX
                If OverallMaxY < MinY + MaxY Then OverallMaxY = MinY + MaxY
            Next
            MinX = LeastMinX
            MinY = LeastMinY
            ' MaxX becomes the overall X span of the plan view.
            MaxX = OverallMaxX - LeastMinX
            MaxY = OverallMaxY - LeastMinY

            ' FirstWindowLength is the sum of the widths of every window in the first set, not
            ' just the first window.
            Dim FirstWindowLength As Single = 0
            If Not SourceCommon Is Nothing AndAlso SourceCommon.WindowSets.Count > 0 Then
                For Each oWin In SourceCommon.WindowSets(0).Windows
                    FirstWindowLength = FirstWindowLength + oWin.Width
                Next
            End If

            For i = 0 To UBound(oSegmentLists)
                ' Shifts X only, putting the left edge at total/2 - span/2 so the plan is centred
                ' on the elevation's midpoint. Example: total 96, span 90, MinX -3 gives a shift
                ' of 6, so the plan runs from 3 to 93, centred on 48.
                oSegmentLists(i) = MoveSegmentList(-((MinX) - ((FirstWindowLength / 2) - (MaxX / 2))), 0, oSegmentLists(i))
            Next

            For i = 0 To WinCount - 1
                ' A new layer is made for each window, so window i holds only its own rectangle.
                ' DrawBayBowOverallFrameWidth later finds it by this name.
                Dim oBayLayer As New ZALDETIA.Controls.RenderControl.Primes.LayerContainer("Bow Bay Section")
                oPrime = New ZALDETIA.Controls.RenderControl.Primes.DrawRegion(ZALDETIA.Controls.RenderControl.Primes.PrimeFill.Hollow)
                For Each oSeg In oSegmentLists(i)
                    ' Only line segments become region lines. Any other segment type is left out
                    ' of the drawing.
                    If oSeg.SegmentType = ParadigmPlus.SegmentTypes.LineSegment Then
                        LSeg = oSeg
                        oPrime.AddLine(LSeg.StartX, LSeg.StartY, LSeg.EndX, LSeg.EndY)
                    End If

                Next
                oBayLayer.AddPrime(oPrime)
                SourceCommon.WindowSets(0).Windows(i).oPC.AddLayer(oBayLayer)
            Next
        End If
    End Sub


    ''' <summary>
    ''' Returns the straight-line length between a line's two end points, or 0 when no line is
    ''' given. Example: (0,0) to (3,4) gives 5.
    ''' </summary>
    Private Function Distance(ByRef oBaseLine As ZALDETIA.Controls.RenderControl.Primes.DrawRegion.RegionLine) As Single
        'Get simple distance for a line
        If Not oBaseLine Is Nothing Then
            Return CSng(Math.Sqrt((oBaseLine.X1 - oBaseLine.X2) ^ 2 + (oBaseLine.Y1 - oBaseLine.Y2) ^ 2))
        Else
            Return 0
        End If
    End Function

    ''' <summary>
    ''' Fills oDT from the PropertyBag cache when the SQL text is already a key. Otherwise it runs
    ''' the query, takes its first table and caches that under the SQL text.
    ''' </summary>
    Private Sub FillAttributeDataset(ByVal strSQL As String, ByRef oDT As DataTable)
        Dim DoQuery As Boolean = True
        Dim dsTemp As Object = GetDataSet(strSQL)
        If Not IsNothing(dsTemp) Then
            ' If the cached object cannot be assigned to a DataTable, the exception is swallowed
            ' and DoQuery stays True, so the query runs again.
            Try
                oDT = dsTemp
                DoQuery = False
            Catch ex As Exception

            End Try
        End If
        If DoQuery Then
            'pull the dataset filling from DataAccess
            Dim oPKDA As PKDataAccess = New PKDataAccess(Me)
            ' When the query returns no DataSet or no tables, oDT keeps whatever the caller passed
            ' in.
            Dim ds As DataSet = oPKDA.ExecuteQuery(strSQL)
            If (Not (ds) Is Nothing) AndAlso (ds.Tables.Count > 0) Then
                oDT = ds.Tables(0)
            End If
            ' The result is stored even when it is Nothing. A Nothing entry reads back as Nothing
            ' and triggers a new query next time.
            AddToPropertyBag(PropertyBag, strSQL, oDT)
        End If


    End Sub

    ''' <summary>
    ''' Looks up a cached object in PropertyBag by key, returning Nothing when the key is absent.
    ''' </summary>
    Private Function GetDataSet(ByVal Model As String) As Object
        Dim oResult As Object
        oResult = FindProperty(PropertyBag, Model)

        Return oResult
    End Function

    Public Sub AddToPropertyBag(ByVal APropertyBag As Hashtable, ByVal Key As Object, ByVal Value As Object)
        ' Hashtable.Add throws on a key that already exists, so an existing key is overwritten
        ' instead.
        If APropertyBag.Contains(Key) Then
            APropertyBag(Key) = Value
        Else
            APropertyBag.Add(Key, Value)
        End If
    End Sub

    ''' <summary>
    ''' Returns Nothing when the bag itself is Nothing. A Hashtable indexer also returns Nothing for
    ''' a missing key, so callers cannot tell the two cases apart.
    ''' </summary>
    Public Function FindProperty(ByVal APropertyBag As Hashtable, ByVal FindKey As Object) As Object
        FindProperty = Nothing
        If Not IsNothing(APropertyBag) Then
            FindProperty = APropertyBag(FindKey)
        End If
    End Function
    Protected Overrides Sub DrawUEFWindow(ByVal window As ParadigmPlus.AWindow)
        ' LDSelected starts at 100 and holds the last non-zero glass draw order seen. A panel with
        ' no order of its own reuses the previous panel's value.
        Dim LDSelected As Object = 100
        Dim doLayerDrawOrders As Boolean = False
        'Evaluate the window for special logic
        If ValidForDrawing(window) AndAlso CSSharedFunctions.IsStileAndRailOverlapProduct(window) AndAlso window.SubUnitType = ParadigmPlus.SubUnitTypes.None AndAlso StileAndRailSlabsCanDraw(window) = True Then
            ' For a top-level stile-and-rail overlap window whose slabs can all draw, library
            ' class 1010 first draws the elevation through its DrawElevation function. Draw orders
            ' are then fixed after the base drawing.
            LibraryObject.RunPKLibraryClassFunction(1010, "WindowDimensionFiltering_LiftAndSlide", "DrawElevation", New Object() {window})
            doLayerDrawOrders = True
        End If

        ' The base drawing must run first so the panel layers adjusted below already exist.
        MyBase.DrawUEFWindow(window)

        'Lift and Slide
        If doLayerDrawOrders AndAlso window.SubUnitType = ParadigmPlus.SubUnitTypes.None Then
            ' Only glass panels under vertical stile-and-rail slabs get new draw orders.
            Dim oStilesAndRails As ParadigmPlus.WindowList = window.SubUnits.GetByType(ParadigmPlus.SubUnitTypes.StileAndRailSlabVertical)
            For Each oSnR As ParadigmPlus.AWindow In oStilesAndRails
                Dim oSubListDrawOrder As ParadigmPlus.WindowList = oSnR.SubUnits.GetAllSubUnits
                For Each oPanel As ParadigmPlus.AWindow In oSubListDrawOrder
                    If oPanel.SubUnitType = ParadigmPlus.SubUnitTypes.GlassRectangleSlab OrElse oPanel.SubUnitType = ParadigmPlus.SubUnitTypes.GlassParallelogramSlab Then
                        'We Found the Glass Piece - get what it thinks the LayerDrawOrder should be
                        Dim oAADP As AAdvacnedDrawingParametric = TryCast(oPanel.ADP, AAdvacnedDrawingParametric)
                        ' A draw order of 0 is treated as unset and does not replace LDSelected.
                        If Not oAADP Is Nothing AndAlso oAADP.DrawingSettings.LayerDrawOrder <> 0 Then
                            LDSelected = oAADP.DrawingSettings.LayerDrawOrder
                        End If
                        For Each oLayer As ZALDETIA.Controls.RenderControl.Primes.LayerContainer In oPanel.oPC.oLayers
                            'Bead Layer
                            If oLayer.sLayerName = "Beading Detail" Then
                                ' Beading and raised detail sit 5 and 10 above the glass order.
                                ' Example: glass order 40 gives 45 and 50, so both draw above the
                                ' glass.
                                oLayer.DrawOrder = LDSelected + 5
                            ElseIf oLayer.sLayerName = "Raised Detail" Then
                                oLayer.DrawOrder = LDSelected + 10
                            End If
                        Next
                    End If
                Next
            Next
        End If
    End Sub


    ''' <summary>
    ''' True only when the window is valid and has at least one vertical stile-and-rail slab. Each
    ''' slab whose ADP is a StileAndRailSlab must also report ValidForDrawing. Slabs with another
    ''' ADP type do not affect the result.
    ''' </summary>
    Private Function StileAndRailSlabsCanDraw(ByVal SourceWindow As ParadigmPlus.AWindow) As Boolean
        StileAndRailSlabsCanDraw = False
        If ValidForDrawing(SourceWindow) Then
            Dim order As ParadigmPlus.WindowList = SourceWindow.SubUnits.GetByType(ParadigmPlus.SubUnitTypes.StileAndRailSlabVertical)
            ' With no vertical slabs this is False and stays False.
            StileAndRailSlabsCanDraw = CBool(order.Count > 0)
            For Each oSnr As ParadigmPlus.AWindow In order
                Dim snr As StileAndRailSlab = TryCast(oSnr.ADP, StileAndRailSlab)
                If Not snr Is Nothing Then
                    ' And does not short-circuit, so ValidForDrawing runs on every slab even after
                    ' one has failed.
                    StileAndRailSlabsCanDraw = StileAndRailSlabsCanDraw And snr.ValidForDrawing()
                End If
            Next
        End If
    End Function


    ''' <summary>
    ''' Puts every grille layer 10 above the draw order of the rectangular stile-and-rail glass
    ''' panel it belongs to. This keeps grilles drawn over that glass.
    ''' </summary>
    Private Sub UpdateStileAndRailGrilleDrawOrder(ByVal SourceCommon As ParadigmPlus.AVSACommon)
        If Not SourceCommon Is Nothing Then
            For Each oWin As ParadigmPlus.AWindow In SourceCommon.Windows
                If CSSharedFunctions.IsStileAndRailOverlapProduct(oWin) AndAlso Not oWin.Grillepattern Is Nothing Then
                    For Each oSnr As ParadigmPlus.AWindow In oWin.SubUnits.GetAllSubUnits()
                        If oSnr.SubUnitType = ParadigmPlus.SubUnitTypes.GlassRectangleSlab Then
                            Dim snr As SnRGlassPanelParametric = TryCast(oSnr.ADP, SnRGlassPanelParametric)
                            ' Only panels with an SnRGlassPanelParametric ADP and at least one
                            ' glass are handled, and only their first glass is used.
                            If Not snr Is Nothing AndAlso oSnr.glass.Count > 0 Then
                                'Get grilles per glass for this S&R Glass
                                Dim oGrilleList As New ParadigmPlus.GrilleBarList
                                ' The second list is a throwaway target. Only oGrilleList is read
                                ' afterwards.
                                GrilleBOMLogic.GetGrillesPerGlass(oWin, oSnr.glass(0), oGrilleList, New ParadigmPlus.GrilleBarList)
                                For Each oGrille As ParadigmPlus.GrilleBar In oGrilleList
                                    For Each ooLayer As ZALDETIA.Controls.RenderControl.Primes.LayerContainer In oGrille.oPC.oLayers
                                        ooLayer.DrawOrder = snr.DrawingSettings.LayerDrawOrder + 10
                                    Next
                                Next
                            End If
                        End If
                    Next
                End If
            Next
        End If
    End Sub

    ''' <summary>
    ''' For radius-DLO windows, handles "Frame Radius" and "Frame Short Side". With ResetToOriginal
    ''' False, each value is saved in the window's property bag and set to -1. With True, the saved
    ''' value is read back and reapplied. Keys combine the window ID and the dimension's backend
    ''' name, so restore must see the same windows.
    ''' </summary>
    Private Sub ResetFrameDimensionsForDimensionlines(ByVal sourceWrap As ParadigmPlus.AVSAWrapping, ByVal ResetToOriginal As Boolean)
        Dim objDimension As ParadigmPlus.Dimension = Nothing
        Dim DimKey As String = "WID{0} {1}"
        Dim oVal As Single = 0
        For Each window As ParadigmPlus.AWindow In sourceWrap.Windows
            ' Windows that are not radius DLO are left untouched.
            If (CSSharedFunctions.WindowIsRadiusDLO(window)) Then
                'Frame Radius
                objDimension = window.Dimensions.Item("Frame Radius")
                If (Not objDimension Is Nothing) Then
                    oVal = -1
                    If ResetToOriginal Then
                        ' If the stored text does not parse, Single.TryParse sets oVal to 0, so
                        ' the dimension becomes 0 rather than -1.
                        Single.TryParse(CStr(SharedLibrary.GetPropertyBagItem(window, String.Format(DimKey, window.ID.ToString, objDimension.BackendName))), oVal)
                    Else
                        SharedLibrary.SetPropertyBagItem(window, String.Format(DimKey, window.ID.ToString, objDimension.BackendName), objDimension.Value)
                    End If
                    ' Runs in both modes: -1 after saving, the restored number after reading.
                    objDimension.Value = oVal
                End If
                'Frame Short Side
                objDimension = window.Dimensions.Item("Frame Short Side")
                If (Not objDimension Is Nothing) Then
                    oVal = -1
                    If ResetToOriginal Then
                        Single.TryParse(CStr(SharedLibrary.GetPropertyBagItem(window, String.Format(DimKey, window.ID.ToString, objDimension.BackendName))), oVal)
                    Else
                        SharedLibrary.SetPropertyBagItem(window, String.Format(DimKey, window.ID.ToString, objDimension.BackendName), objDimension.Value)
                    End If
                    objDimension.Value = oVal
                End If
            End If
        Next
    End Sub


    ''' <summary>
    ''' Runs only when SourceWindow is the last window in the wrapping, so the delayed handling
    ''' happens once per wrapping. It then applies the eyebrow dimension handling to each distinct
    ''' parent window set.
    ''' </summary>
    Private Sub HandleDelayedDimensionChange(ByVal SourceWindow As ParadigmPlus.AWindow, ByVal sourceWrap As ParadigmPlus.AVSAWrapping)
        Dim uniqueWindowSets As New ParadigmPlus.WindowSetList
        If Not sourceWrap Is Nothing AndAlso Not SourceWindow Is Nothing AndAlso sourceWrap.Windows.Item(sourceWrap.Windows.Count - 1) Is SourceWindow Then
            'Get unique list of windowsets
            For Each window As ParadigmPlus.AWindow In sourceWrap.Windows
                ' A window set is added once, in the order its first window appears. Windows with
                ' no parent set are skipped.
                If Not window.ParentWindowset Is Nothing AndAlso Not uniqueWindowSets.Contains(window.ParentWindowset) Then
                    uniqueWindowSets.Add(window.ParentWindowset)
                End If
            Next

            'Now handle each windowsets dimensional values
            For Each windowSet As ParadigmPlus.AWindowset In uniqueWindowSets
                ' Only extended eyebrow and extended quarter eyebrow shapes are handled. Any other
                ' shape is skipped.
                Select Case CSSharedFunctions.WindowsetDLOShape(windowSet)
                    Case ParadigmPlus.WindowTypes.ExtendedEyebrow
                        HandleDelayedDimensionChangeExtendedEyebrow(windowSet, SourceWindow)
                    Case ParadigmPlus.WindowTypes.ExtendedQuarterEyebrow
                        HandleDelayedDimensionChangeExtendedQuarterEyebrow(windowSet)
                End Select
            Next

        End If

    End Sub


End Class
