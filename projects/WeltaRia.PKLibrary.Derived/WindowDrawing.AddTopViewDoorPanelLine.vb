' Adjusts the base drawing script for a few special cases. It skips top-down and wrapped drawing
' for corner groups with more than two sides, hides every layer for non-standard items, and keeps
' stile-and-rail door offsets in step with settings fetched by name through library class function
' 1009. It also strips glass from standalone panel inserts. The stile-rail offset overrides,
' GFWOffsets and GetTrueStileAndRailGlassOffsets all get their values through
' GetSnRDrawingSettingfrom251, and most other overrides pass straight to the base class.
Imports System.Math

Imports ZALDETIA.Controls.RenderControl.Primes
Imports ZALDETIA.Controls.RenderControl
Imports WeltaRia


Partial Public Class WindowDrawing
    Inherits GeneratedScript_Drawing

    ''' <summary>
    ''' Builds an invisible-fill region holding one line of length sDoorWidth from the start point,
    ''' at sDesgrees measured from +X toward +Y; e.g. start (10, 5), width 36, 90 degrees gives cos
    ''' 0 and sin 1, so the line ends near (10, 41).
    ''' </summary>
    Private Function AddTopViewDoorPanelLine(ByVal sStartX As Single, ByVal sStartY As Single, ByVal sDoorWidth As Single, ByVal sDesgrees As Single) As DrawRegion
        Dim oLineRight As DrawRegion = New DrawRegion(PrimeFill.FILL_INVISIBLE)
        'Angle conversion
        Dim iRightAngle As Double = (sDesgrees / 180) * PI
        ' The degrees are converted to radians as degrees / 180 * PI because Cos and Sin from
        ' System.Math take radians.
        oLineRight.AddLine(sStartX, sStartY, sStartX + (sDoorWidth * Cos(iRightAngle)), sStartY + (sDoorWidth * Sin(iRightAngle)))
        Return oLineRight
    End Function


    ''' <summary>
    ''' Skips the base top-down drawing in two cases: the first window's sub-mull group splits into
    ''' more than two side lists, or any sloped window in it has its windowset's "Corner Unit Type"
    ''' answered "Inverted". In every other case, including no windows or no group, it falls through
    ''' to the base drawing.
    ''' </summary>
    Protected Overrides Sub DrawAngledUnitTopDownView(ByVal SourceCommon As AVSACommon)

        ' HOLD CORNER STRAIGHT UNIT VS ANGLED. DIFFERENT DRAWING HAQNDLED ELSEWHERE

        Dim oSMG As MullHelpers.SubMullGroup
        Dim oWindow As AWindow
        Dim oDimension As Dimension

        If SourceCommon.Windows.Count > 0 Then

            oSMG = MullHelpers.GetSMGFromWindow(SourceCommon.Windows(0))
            If oSMG IsNot Nothing Then
                If oSMG.WIDs.Count > 0 Then
                    ' Groups with more than two sides are left undrawn here, so the loop below
                    ' only runs for one- or two-sided groups.
                    If Corner_GetWindowListsPerSideFromSMG(oSMG).Count > 2 Then Exit Sub


                    For Each oWindow In oSMG.WIDs
                        If oWindow.ProductConfiguration = ProductConfigurations.Sloped Then
                            If oWindow.ParentWindowset IsNot Nothing Then
                                oDimension = oWindow.ParentWindowset.Dimensions.Item("Corner Unit Type")
                                If oDimension IsNot Nothing Then
                                    If oDimension.CurrentAnswer IsNot Nothing Then
                                        ' One inverted sloped window is enough to suppress the
                                        ' whole group's top-down view.
                                        If oDimension.CurrentAnswerBackendName = "Inverted" Then Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next

                End If
            End If
        End If

        MyBase.DrawAngledUnitTopDownView(SourceCommon)

    End Sub
    ''' <summary>
    ''' Draws one wrapped section unless the same more-than-two-sides rule applies. Drawing is
    ''' bracketed by ResetFrameDimensionsForDimensionlines with False before and True after, and the
    ''' early exit returns before either call runs.
    ''' </summary>
    Public Overrides Sub IndexedWrappingDrawMe(ByVal SourceWrap As AVSAWrapping, ByVal DrawSection As Int32)
        Dim oSMG As MullHelpers.SubMullGroup


        'This is thne angled corner groups.  Angle corners currently have the frames drown as the glass 
        'fills the space.  This will draw the glass relative to the site, and the frames relative to the frame positions.
        ' Leave this alone, this is how anyone else will do it!


        If SourceWrap.Windows.Count > 0 Then

            oSMG = MullHelpers.GetSMGFromWindow(SourceWrap.Windows(0))
            If oSMG IsNot Nothing Then
                If oSMG.WIDs.Count > 0 Then
                    If Corner_GetWindowListsPerSideFromSMG(oSMG).Count > 2 Then Exit Sub
                End If
            End If
        End If


        ResetFrameDimensionsForDimensionlines(SourceWrap, False)

        ' Any one of these checks marks the first window as a non-standard item, which sends it to
        ' the hide-all-layers branch below.
        Dim bOtherMilenixItem As Boolean = (CC_IsOtherMilenixItem(SourceWrap.Windows(0)) Or CC_IsOtherMilenixPart(SourceWrap.Windows(0)) Or CC_IsCustomUnit(SourceWrap.Windows(0)) Or CC_IsLinealBulkParts(SourceWrap.Windows(0)) Or CC_IsSpecialOrderItem(SourceWrap.Windows(0)) Or CC_IsComponentPartsOtherComponent(SourceWrap.Windows(0)) Or CC_IsTestItem(SourceWrap.Windows(0)))
        ' Moved logic for special inserts to outside the BaseDrawing Logic into WindowDrawing.vb. 
        Dim bComponentPartsInserts As Integer = (CC_IsStandAloneComponentParts(SourceWrap.Windows(0)) AndAlso Not (CC_IsStandAloneComponentPartsGlass(SourceWrap.Windows(0)) Or CC_IsStandAloneComponentPartsScreen(SourceWrap.Windows(0)) Or CC_IsStandAloneComponentPartsPanelInsert(SourceWrap.Windows(0))))


        ' Boolean Or Integer yields an Integer here, and Case False matches zero, so the base
        ' drawing path is taken only when both flags are false; e.g. False Or -1 gives -1, which
        ' goes to Case Else.
        Select Case bOtherMilenixItem Or bComponentPartsInserts
            Case False
                ' For a corner section we do not want to show doors in weep holes 
                If CC_IsCornerSection(SourceWrap.Windows(0)) And CC_IsExteriorDoor(SourceWrap.Windows(0)) Then
                Else
                    ' A window that is both a corner section and an exterior door gets neither
                    ' base drawing nor hidden layers in this branch.
                    MyBase.IndexedWrappingDrawMe(SourceWrap, DrawSection)
                End If

            Case Else
                Dim lcon As LayerContainer
                ' Instead of drawing, every layer already in the window's prime container is
                ' marked invisible.
                For Each lcon In SourceWrap.oPC.oLayers
                    lcon.Invisible = True
                Next
        End Select
        ResetFrameDimensionsForDimensionlines(SourceWrap, True)
    End Sub

    ''' <summary>
    ''' This and the following cross-section overrides pass their arguments straight to the base
    ''' implementation unchanged.
    ''' </summary>
    Public Overrides Function GetCrossSectionDetails(ByVal SourceWindow As AWindow) As List(Of NonCS_DrawingLogic.CrossSectionDetail)
        Return MyBase.GetCrossSectionDetails(SourceWindow)
    End Function
    Public Overrides Function CrossSectionDetailsEqual(ByVal SourceDetail As NonCS_DrawingLogic.CrossSectionDetail, ByVal CompairDetail As NonCS_DrawingLogic.CrossSectionDetail, ByVal SubUnitTypeToCheck As List(Of SubUnitTypes)) As Boolean
        Return MyBase.CrossSectionDetailsEqual(SourceDetail, CompairDetail, SubUnitTypeToCheck)
    End Function
    Public Overrides Sub CrossSectionedElevationDrawingLogic(ByVal SourceWindows() As AWindow, ByVal CommonPC As PrimeContainer, ByVal ds As DrawingSection)
        MyBase.CrossSectionedElevationDrawingLogic(SourceWindows, CommonPC, ds)
    End Sub
    Public Overrides Sub StandardCrossSectionedElevationDrawingLogic(ByVal SourceWindows() As AWindow, ByVal CommonPC As PrimeContainer, ByVal ds As DrawingSection)
        MyBase.StandardCrossSectionedElevationDrawingLogic(SourceWindows, CommonPC, ds)
    End Sub
    Public Overrides Function GetCrossSectionedElevationDrawingSection() As DrawingSection
        Return MyBase.GetCrossSectionedElevationDrawingSection
    End Function
    Public Overrides Function GetCrossSectionDrawingSection() As DrawingSection
        Return MyBase.GetCrossSectionDrawingSection()
    End Function
    Public Overrides Function GetCrossSectionBorderMarginOffset() As Double
        Return MyBase.GetCrossSectionBorderMarginOffset
    End Function
    Public Overrides Function GetCrossSectionADPs(ByVal SourceDetail As NonCS_DrawingLogic.CrossSectionDetail, ByRef ADPToWindowList As System.Collections.Generic.Dictionary(Of AAdvacnedDrawingParametric, AWindow)) As System.Collections.Generic.List(Of AAdvacnedDrawingParametric)
        Return MyBase.GetCrossSectionADPs(SourceDetail, ADPToWindowList)
    End Function


    ''' <summary>
    ''' Asks library class function 1014 to build the cross-section components and returns its list
    ''' as is, so a Nothing result is returned as Nothing. Only when the call or the cast throws
    ''' does it fall back to the base components.
    ''' </summary>
    Public Overrides Function GetCurrentDetailComponents(ByVal DrawSection As DrawingSection, ByVal oC As AVSACommon) As List(Of IComponent)
        Dim lComp As New List(Of IComponent)
        Dim myEx As Exception

        Try

            lComp = CType(Me.LibraryObject.RunPKLibraryClassFunction(1014, "WindowEDMLDrawingLibrary", "BuildCrossSection", New Object() {DrawSection, oC}), List(Of IComponent))


            Return lComp
        Catch Ex As Exception
            ' The exception is kept in a local and not rethrown, so any library failure silently
            ' selects the base result.
            myEx = Ex

        End Try

        Return MyBase.GetCurrentDetailComponents(DrawSection, oC)
    End Function
    ''' <summary>
    ''' For stile-and-rail doors with calculation specifications, refreshes three offset settings
    ''' and returns True only when at least one stored value was replaced. It also sets the layer
    ''' name to "Outside of Frame" whether or not anything changed. Other parameter types, a failed
    ''' cast or missing specifications go to the base method.
    ''' </summary>
    Public Overrides Function GFWOffsets(ByVal ADP As AAdvacnedDrawingParametric, ByVal window As AWindow) As Boolean
        If ADP.Type = AdvancedDrawingParametricTypes.StileAndRailDoor Then
            Dim oSnRDoor As StileAndRailDoor = TryCast(ADP, StileAndRailDoor)
            If oSnRDoor IsNot Nothing Then
                Dim oSnRDoorCS As StileAndRailDoorCalculationSpecifications = oSnRDoor.CalculationSpecifications
                Dim bReturn As Boolean = False
                If oSnRDoorCS IsNot Nothing Then

                    'Sidelite Frames
                    Dim aoFrameToPanelOffsets As OffsetSettings = CType(GetSnRDrawingSettingfrom251("GetFrameToPanelOffsets", window), OffsetSettings)
                    If aoFrameToPanelOffsets IsNot Nothing Then

                        ' A stored value is replaced when it is missing or when Equals reports it
                        ' differs from the fetched one; a fetched Nothing leaves it untouched.
                        If oSnRDoorCS.FrameToSlabOffsets Is Nothing OrElse Not aoFrameToPanelOffsets.Equals(oSnRDoorCS.FrameToSlabOffsets) Then
                            oSnRDoorCS.FrameToSlabOffsets = aoFrameToPanelOffsets
                            bReturn = True
                        End If
                    End If

                    aoFrameToPanelOffsets = CType(GetSnRDrawingSettingfrom251("GetFrameThicknessOffsets", window), OffsetSettings)
                    If aoFrameToPanelOffsets IsNot Nothing Then
                        If oSnRDoorCS.FrameToInsideFrameOffsets Is Nothing OrElse Not aoFrameToPanelOffsets.Equals(oSnRDoorCS.FrameToInsideFrameOffsets) Then
                            oSnRDoorCS.FrameToInsideFrameOffsets = aoFrameToPanelOffsets
                            bReturn = True
                        End If
                    End If

                    Dim dInterlocks() As Double = CType(GetSnRDrawingSettingfrom251("GetInterlockWidths", window), Double())
                    If dInterlocks IsNot Nothing Then
                        ' ArraysEqual returns False when the stored array is Nothing, so any
                        ' fetched array replaces a missing one.
                        If Not (ArraysEqual(dInterlocks, oSnRDoorCS.InterlockWidths)) Then
                            oSnRDoorCS.InterlockWidths = dInterlocks
                            bReturn = True
                        End If
                    End If
                    ADP.DrawingSettings.LayerName = "Outside of Frame"
                    Return bReturn
                End If
            End If
        End If
        Return MyBase.GFWOffsets(ADP, window)
    End Function
    ''' <summary>
    ''' Returns True only when both arrays exist, share an upper bound and match element by element.
    ''' Two Nothing arrays compare False, while two empty arrays have UBound -1, skip the loop and
    ''' compare True; {1, 2} against {1, 2, 3} fails on UBound.
    ''' </summary>
    Private Function ArraysEqual(ByVal dArray1() As Double, ByVal dArray2() As Double) As Boolean
        Dim bReturn As Boolean = False
        If dArray1 IsNot Nothing AndAlso dArray2 IsNot Nothing AndAlso UBound(dArray1) = UBound(dArray2) Then
            bReturn = True
            For R As Integer = 0 To UBound(dArray1)
                If dArray1(R) <> dArray2(R) Then
                    bReturn = False
                    Exit For
                End If
            Next
        End If
        Return bReturn
    End Function


    ''' <summary>
    ''' Detail 1 insets glass by the negated true glass offsets and gives other sub-units zero
    ''' offsets, while detail 2 applies one bead offset to all four sides. For example, glass
    ''' offsets of 0.28125 on the sides and 0.25 on top and bottom become -0.28125 and -0.25 here.
    ''' Any other detail number goes to the base method.
    ''' </summary>
    Protected Overrides Function GetOffsetsStileRailBeadingDetail(ByVal panel As AWindow, ByRef lOffsets As DrawingOffsetList, ByVal StickingOptionName As String, ByVal DetailNumber As Integer) As OffsetSettings
        If DetailNumber = 1 Then
            If panel.SubUnitType = SubUnitTypes.Glass Then
                Dim oResultsInverted As OffsetSettings = GetTrueStileAndRailGlassOffsets(panel)
                Return New OffsetSettings(-oResultsInverted.LeftSideOffset, -oResultsInverted.RightSideOffset, -oResultsInverted.TopOffset, -oResultsInverted.BottomOffset)
            Else
                Return New OffsetSettings(0, 0, 0, 0)
            End If

        ElseIf DetailNumber = 2 Then
            Dim dOffset As Single = CSng(GetSnRDrawingSettingfrom251("GetStile_And_RailGlazingBeadDetailOffset", panel))
            Return New OffsetSettings(dOffset, dOffset, dOffset, dOffset)

        End If
        Return MyBase.GetOffsetsStileRailBeadingDetail(panel, lOffsets, StickingOptionName, DetailNumber)
    End Function

    ''' <summary>
    ''' Starts from one uniform glass offset, read using the panel itself, then walks up to the
    ''' top-level unit to test its series, product type and answers. For the one series name tested,
    ''' an outswing unit whose sidelite operation is not "Fixed - Direct Set" gets 0.03125 added to
    ''' the left and right only; e.g. 0.25 becomes 0.28125 on the sides and stays 0.25 on top and
    ''' bottom.
    ''' </summary>
    Private Function GetTrueStileAndRailGlassOffsets(ByVal panel As AWindow) As OffsetSettings
        Dim dOffset As Single
        Dim baseUnit As Window = panel
        Dim oretOFSET As OffsetSettings
        Dim sideliteToVSACorner As Boolean

        'This function calculates for the MAIN UNIT.
        While baseUnit.ParentWindow IsNot Nothing
            baseUnit = baseUnit.ParentWindow
        End While


        dOffset = CSng(GetSnRDrawingSettingfrom251("GetStile_And_RailGlassOffset", panel))
        oretOFSET = New OffsetSettings(dOffset, dOffset, dOffset, dOffset)

        sideliteToVSACorner = CSSharedFunctions.CC_IsComplementaryProducts(baseUnit)
        ' The series test passes when the unit is not a complementary product, or when it is an
        ' exterior door that is not all-stat.
        If (baseUnit.SeriesName = "VistaLuxe Collection") And (sideliteToVSACorner = False OrElse (CC_IsExteriorDoor(baseUnit) = True And CC_IsAllStat(baseUnit) = False)) Then

            If CSSharedFunctions.GetQuestionCurrentBackEndValue(baseUnit, "Unit", "Operation", True, "") = "Outswing" Then
                If CSSharedFunctions.GetQuestionCurrentBackEndValue(baseUnit, "Unit", "Sidelite Operation", True, "") <> "Fixed - Direct Set" Then
                    oretOFSET.LeftSideOffset += 0.03125
                    oretOFSET.RightSideOffset += 0.03125
                End If
            End If
        End If

        Return oretOFSET

    End Function
    ''' <summary>
    ''' Prefit uses the true glass offsets as positive values, unlike beading detail 1, and a
    ''' uniform panel offset for panels; other sub-unit types use the base method.
    ''' </summary>
    Protected Overrides Function GetOffsetsStileRailPanelPrefit(ByVal panel As AWindow, ByRef lOffsets As DrawingOffsetList) As OffsetSettings
        If panel.SubUnitType = SubUnitTypes.Glass Then
            Return GetTrueStileAndRailGlassOffsets(panel)
        ElseIf panel.SubUnitType = SubUnitTypes.Panel Then
            Dim dOffset As Single
            dOffset = CSng(GetSnRDrawingSettingfrom251("GetStile_And_RailPanelOffset", panel))
            Return New OffsetSettings(dOffset, dOffset, dOffset, dOffset)
        End If
        Return MyBase.GetOffsetsStileRailPanelPrefit(panel, lOffsets)
    End Function
    Protected Overrides Function GetOffsetsStileRailRaisedDetail(ByVal panel As AWindow, ByRef lOffsets As DrawingOffsetList, ByVal PanelTypeName As String, ByVal DetailNumber As Integer) As OffsetSettings
        If DetailNumber = 1 Then
            ' The style answer is read from the top-level unit, so the walk up through parent
            ' windows must finish before the lookup.
            Dim objRoot As Window = CType(panel, Window)
            While objRoot.ParentWindow IsNot Nothing
                objRoot = objRoot.ParentWindow
            End While
            Dim Style As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(objRoot, "Unit", "Panel Style", True, "")
            If PanelTypeName = "Flat" Or Style = "1 Lite Over Pet Portal" Then
                Return Nothing  'An offset of -1 creates a flat panel for vinyl.  Not for T&G.
            Else
                Dim dOffset As Single = CSng(GetSnRDrawingSettingfrom251("GetRaisedPanelDetailOffset", panel))
                Return New OffsetSettings(dOffset, dOffset, dOffset, dOffset)
            End If
        Else
            Return MyBase.GetOffsetsStileRailRaisedDetail(panel, lOffsets, PanelTypeName, DetailNumber)
        End If
    End Function
    ''' <summary>
    ''' Runs a named function of library class function 1009 with the window as its only argument.
    ''' Callers cast the result with CType or CSng to the type each function name returns, and CSng
    ''' turns a Nothing result into 0.
    ''' </summary>
    Private Function GetSnRDrawingSettingfrom251(ByVal strFunctionName As String, ByVal oWindow As Window) As Object
        Return Me.LibraryObject.RunPKLibraryClassFunction(1009, "WindowQuestionFiltering_PanelStyle", strFunctionName, New Object() {oWindow})
    End Function


    ''' <summary>
    ''' After the base count, forces the glass count to zero when the unit's parent window is a
    ''' standalone panel insert.
    ''' </summary>
    Public Overrides Sub GetGlassCount(ByVal window As AWindow, ByRef DrawingInfo As DrawingInformation)
        MyBase.GetGlassCount(window, DrawingInfo)

        Dim windowParent As AWindow = CSSharedFunctions.GetParentWindow(window, SubUnitTypes.None)

        If CSSharedFunctions.CC_IsStandAloneComponentPartsPanelInsert(windowParent) Then
            DrawingInfo.GlassCount = 0
        End If
    End Sub

    ''' <summary>
    ''' For standalone panel inserts, replaces the final glass list with an empty one after base
    ''' drawing and removes the "Glass" and "Daylight Opening" layers.
    ''' </summary>
    Public Overrides Sub DrawUnit(ByVal window As AWindow, ByRef DrawingInfo As DrawingInformation)
        MyBase.DrawUnit(window, DrawingInfo)

        Dim windowParent As AWindow = CSSharedFunctions.GetParentWindow(window, SubUnitTypes.None)

        If CSSharedFunctions.CC_IsStandAloneComponentPartsPanelInsert(windowParent) Then
            DrawingInfo.FinalGlassList = New WeltaRia.GlassList()

            ' The loop runs from the last index down so that RemoveAt never shifts a layer that
            ' has not been visited yet; removing index 3 of 5 leaves indexes 0 to 2 in place.
            For i As Integer = window.oPC.oLayers.Count - 1 To 0 Step -1
                Dim primeCon As LayerContainer = window.oPC.oLayers(i)
                If primeCon.sLayerName IsNot Nothing AndAlso ((primeCon.sLayerName = "Glass" Or primeCon.sLayerName = "Daylight Opening")) Then
                    window.oPC.oLayers.RemoveAt(i)
                End If
            Next
        End If

    End Sub


End Class
