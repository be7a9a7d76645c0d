' Classification conditions for windows and doors: each shared function takes a Window, which may
' be a sub-unit, answers one yes/no question about it, and returns False when it is Nothing. The
' answers come from configurator questions read with GetQuestionCurrentBackEndValue, from named
' Dimensions, from client grouping IntegrationIDs and from other CC_ predicates. The glass
' conditions use a shape produced by a library class function. Several conditions first move to
' the top-level or parent window, either by walking ParentWindow or through GetParentWindow, so
' that a sub-unit is judged by the unit it belongs to. Every glass-shape condition follows one
' pattern: scan the glass sub-assemblies, turn each one's first glass item into a shape, and
' return True on the first shape in the wanted set.
Imports ZALDETIA.DataAccessInterface
Imports TormeVex
Imports System.Data.Common
Imports WeltaRia
Imports System.Collections.ObjectModel
Imports WeltaRia.PKLibrary.SharedLibrary
Imports TormeVex.GeneralMath

Partial Public Class CSSharedFunctions
    Inherits VSAPKLibrary


#Region "Classification Conditions"

    ''' <summary>
    ''' Returns True only for a top-level unit that meets all of these: its client has a "WOT"
    ''' grouping, it is an exterior door in one of four series, its unit type is Complete Unit,
    ''' Frame Only or Mull Kit, its Door Sill answer is "Aluminum", and its interior species maps to
    ''' "Oak". Only the first "WOT" grouping is examined, because every path through it ends the
    ''' loop.
    ''' </summary>
    Public Shared Function CC_WhiteOakThreshold(ByVal oWindow As Window) As Boolean

        If Not oWindow Is Nothing Then
            ' Without client info or groupings there is nothing to match, so control drops to
            ' Return False.
            If Not oWindow.clientInfo Is Nothing _
                AndAlso Not oWindow.clientInfo.Groupings Is Nothing Then
                For Each item As ClientGrouping In oWindow.clientInfo.Groupings
                    If item.IntegrationID = "WOT" Then

                        ' A sub-unit with a ParentWindow never qualifies; leaving the loop here
                        ' reaches the final Return False.
                        If Not oWindow.ParentWindow Is Nothing Then
                            Exit For
                        End If

                        Dim strSeriesName As String = oWindow.SeriesName
                        Dim blnIsExtDoor As Boolean = CC_IsExteriorDoor(oWindow)
                        ' The Door Sill answer is read from the window's ParentWrapping, not from
                        ' the window itself, and only "Aluminum" passes the check below.
                        Dim strCladMaterial As String = GetQuestionCurrentBackEndValue(oWindow.ParentWrapping, "Casing-Jambs-Trim", "Door Sill", True)
                        Dim strUnitType As String = GetQuestionCurrentBackEndValue(oWindow, "Unit", "Unit Type", True)
                        Dim strExteriorSpecies As String = GetQuestionCurrentBackEndValue(oWindow, "Species-Finish-Color", "Change Species", True)
                        Dim strInteriorSpecies As String = GetQuestionCurrentBackEndValue(oWindow, "Species-Finish-Color", "Species")
                        ' Pine is the fallback species when neither the interior species nor the
                        ' frame species is chosen. Pine later maps to Oak, so an unchanged species
                        ' passes the species test.
                        Dim strInteriorSpeciesHolder As String = "Pine"
                        Dim strSpeciesList As String = ""
                        Dim strInteriorSpeciesCheck As String = ""

                        'if the species was changed on the interior only, or on both interior and exterior, use the interior species
                        If strExteriorSpecies = "Visible Interior" Then
                            strInteriorSpeciesHolder = strInteriorSpecies
                        ElseIf strExteriorSpecies = "Visible Interior and Exterior" Or strExteriorSpecies = "Visible and Non Visible" Then
                            strInteriorSpeciesHolder = strInteriorSpecies
                        ElseIf strExteriorSpecies = "" Or strExteriorSpecies = "Specify" Then
                            'check to see if the specify frame species was used. If so use that species
                            strInteriorSpeciesCheck = GetQuestionCurrentBackEndValue(oWindow, "Species-Finish-Color", "Frame Species", True)
                            ' An empty Frame Species answer keeps the Pine default, and any other
                            ' answer replaces it. A Change Species value outside the cases tested
                            ' here also keeps Pine.
                            If strInteriorSpeciesCheck <> "" Then
                                strInteriorSpeciesHolder = strInteriorSpeciesCheck
                            End If
                        End If

                        strSpeciesList = strInteriorSpeciesHolder

                        ' Any species containing "Fir", or exactly "Pine" or "Oak", collapses to
                        ' "Oak"; any other species is kept and fails the final test. Example:
                        ' Change Species "Visible Interior" with Species "Douglas Fir" gives
                        ' "Oak", while Species "Maple" stays "Maple" and the result is False.
                        If strInteriorSpeciesHolder.Contains("Fir") Or strInteriorSpeciesHolder = "Pine" Or strInteriorSpeciesHolder = "Oak" Then
                            strSpeciesList = "Oak"
                        End If

                        'only return true if the things are met
                        If (strSeriesName = "Heritage Series" Or strSeriesName = "Classic Series" Or strSeriesName = "Ultra Series" Or strSeriesName = "VistaLuxe Collection") AndAlso (strUnitType = "Complete Unit" Or strUnitType = "Frame Only" Or strUnitType = "Mull Kit") Then
                            ' The series and unit-type tests are applied first, and then exterior
                            ' door, aluminum sill and Oak species are each required in turn;
                            ' failing any of them falls through to Exit For.
                            If blnIsExtDoor = True Then
                                If strCladMaterial = "Aluminum" Then
                                    If strSpeciesList = "Oak" Then
                                        Return True
                                    End If
                                End If
                            End If
                        End If

                        ' Reached when the first "WOT" grouping fails a check, so later groupings
                        ' are never inspected.
                        Exit For

                    End If
                Next
            End If
        End If

        Return False

    End Function

    ''' <summary>
    ''' Returns True on any of three independent routes. The first is a vinyl "Replacement" model
    ''' that is not special geo stat, special radius or Forgent. The second is an oversized Latitude
    ''' casement or awning whose Hinging answer is not "S". The third is a "New" double or single
    ''' hung unit of at most 100 united inches in a client with a "UI$" grouping.
    ''' </summary>
    Public Shared Function CC_KVWPocketReplacement(ByVal oWindow As Window) As Boolean

        If Not oWindow Is Nothing Then
            Dim blnIsUI As Boolean = False
            ' All classification flags and both answers are computed up front, so each CC_ call
            ' runs even when the first route already decides the result.
            Dim blnIsForgent As Boolean = CC_IsForgent(oWindow)
            Dim blnIsVinyl As Boolean = CC_IsVinyl(oWindow)
            Dim blnIsSpecialRadius As Boolean = CC_IsSpecialRadius(oWindow)
            Dim blnIsSpecialGeoStat As Boolean = CC_IsSpecialGeoStat(oWindow)
            Dim blnIsDoubleHung As Boolean = CC_IsDoubleHung(oWindow)
            Dim blnIsSingleHung As Boolean = CC_IsSingleHung(oWindow)
            Dim blnIsCasement As Boolean = CC_IsCasement(oWindow)
            Dim blnIsAwning As Boolean = CC_IsAwning(oWindow)
            Dim blnIsOversized As Boolean = CC_IsOversized(oWindow)
            Dim blnIsLatitude As Boolean = CC_IsLatitude(oWindow)
            Dim strHinging As String = GetQuestionCurrentBackEndValue(oWindow, "Unit", "Hinging", True)
            Dim strModel As String = GetQuestionCurrentBackEndValue(oWindow, "Unit", "Model", True)

            ' And and AndAlso share one precedence level and bind left to right, so this is a
            ' plain conjunction; the model text is searched only when the four flags already
            ' agree.
            If blnIsVinyl And Not blnIsSpecialGeoStat And Not blnIsSpecialRadius And Not blnIsForgent AndAlso strModel.Contains("Replacement") Then
                Return True
            End If

            ' The parentheses make the Hinging "S" exclusion apply to both casement and awning; a
            ' Latitude unit that is not oversized never reaches True on this route.
            If blnIsLatitude And blnIsOversized And ((blnIsCasement Or blnIsAwning) And Not strHinging = "S") Then
                Return True
            End If

            If Not oWindow.clientInfo Is Nothing _
                AndAlso Not oWindow.clientInfo.Groupings Is Nothing Then
                ' The loop does not stop at the first match; a "UI$" grouping anywhere in the list
                ' sets the flag.
                For Each item As ClientGrouping In oWindow.clientInfo.Groupings
                    If item.IntegrationID = "UI$" Then
                        blnIsUI = True
                    End If
                Next
            End If

            If blnIsUI And strModel.Contains("New") Then
                Dim sngUnitedInches As Single = 0
                ' Half an inch is added to both width and height before they are summed, and the
                ' sum is then rounded up at one decimal place. Example: 35 by 63.9 gives 35.5 +
                ' 64.4 = 99.9, which passes; 35.25 by 63.9 gives 100.15, rounded up to 100.2,
                ' which fails.
                sngUnitedInches = CSng(oWindow.Width + 0.5 + (oWindow.Height + 0.5))
                sngUnitedInches = MathHelpers.Round(sngUnitedInches, 1, RoundDirection.Up)
                ' The limit is inclusive, so a unit totalling exactly 100.0 united inches still
                ' qualifies when it is double or single hung.
                If sngUnitedInches <= 100 And (blnIsDoubleHung Or blnIsSingleHung) Then
                    Return True
                End If
            End If
        End If

        Return False

    End Function

    ''' <summary>
    ''' A window counts as impact when its Performance answer starts with "Impact" or contains
    ''' "Energy Performance" or "Hurricane Zone", whatever rating wording follows.
    ''' </summary>
    Public Shared Function CC_IsImpact(ByVal oWindow As Window) As Boolean

        If Not oWindow Is Nothing Then
            Dim strPerformance As String = GetQuestionCurrentBackEndValue(oWindow, "Performance", "Performance", True)
            If strPerformance.StartsWith("Impact") Or strPerformance.Contains("Energy Performance") Or strPerformance.Contains("Hurricane Zone") Then
                Return True
            End If
        End If

        Return False

    End Function

    Public Shared Function CC_IsCertifiedImpact(ByVal oWindow As Window) As Boolean

        If Not oWindow Is Nothing Then
            Dim strPerformance As String = GetQuestionCurrentBackEndValue(oWindow, "Performance", "Performance", True)
            ' Uses the same three matches as CC_IsImpact and then rejects answers containing "Not
            ' Rated" or "Not DP Rated". Example: an answer "Impact - Not DP Rated" is impact but
            ' not certified impact.
            If (strPerformance.StartsWith("Impact") Or strPerformance.Contains("Energy Performance") Or strPerformance.Contains("Hurricane Zone")) And Not (strPerformance.Contains("Not Rated") Or strPerformance.Contains("Not DP Rated")) Then
                Return True
            End If
        End If

        Return False

    End Function

    ''' <summary>
    ''' True only for a window with no ParentWindow, meaning the top of its hierarchy.
    ''' </summary>
    Public Shared Function CC_IsParentWindow(ByVal oWindow As Window) As Boolean

        If Not oWindow Is Nothing AndAlso Not oWindow Is Nothing AndAlso oWindow.ParentWindow Is Nothing Then
            Return True
        End If

        Return False

    End Function

    ''' <summary>
    ''' Classifies by the product type of the top-level ancestor. Casement, awning and tilt-turn
    ''' roots return True only when the Hinging answer is "S". The listed picture, transom, studio,
    ''' fixed and direct-set roots always return True, and every other root returns False.
    ''' </summary>
    Public Shared Function CC_IsFlipDims(ByVal oWindow As Window) As Boolean

        If Not oWindow Is Nothing Then
            Dim blnFlipDims As Boolean = False
            Dim oParentWindow As Window = oWindow

            ' Climbs the ParentWindow links to the root, so a sub-unit is classified by the whole
            ' unit it belongs to.
            Do While Not oParentWindow.ParentWindow Is Nothing
                oParentWindow = CType(oParentWindow.ParentWindow, Window)
            Loop

            ' The hinged-type branch is tested first, so a root that also matches a type in the
            ' ElseIf list depends only on its Hinging answer.
            If CC_IsCasement(oParentWindow) Or CC_IsAwning(oParentWindow) Or CC_IsTiltTurn(oParentWindow) Then
                ' Hinging is read from the window passed in, not from the root found above.
                Dim strHinging As String = GetQuestionCurrentBackEndValue(oWindow, "Unit", "Hinging", True)
                If strHinging = "S" Then
                    blnFlipDims = True
                End If
            ElseIf CC_IsCasementAwningPicture(oParentWindow) Or CC_IsCasementAwningTransom(oParentWindow) Or CC_IsDoubleSingleHungStudio(oParentWindow) Or CC_IsDoubleHungStudio(oParentWindow) Or CC_IsSingleHungStudio(oParentWindow) Or CC_IsDoubleSingleHungTransom(oParentWindow) Or CC_IsDoubleHungTransom(oParentWindow) Or CC_IsSingleHungTransom(oParentWindow) Or CC_IsDoorTransom(oParentWindow) Or CC_IsTiltTurnTransom(oParentWindow) Or CC_IsTiltTurnPicture(oParentWindow) Or CC_Is4500Fixed(oParentWindow) Or CC_IsVistaLuxeDirectSet(oParentWindow) Or CC_IsVivanteDirectSet(oParentWindow) Or CC_IsForgentDirectSet(oParentWindow) Or CC_IsDirectSet(oParentWindow) Then
                blnFlipDims = True
            End If

            Return blnFlipDims
        End If

        Return False

    End Function

    ''' <summary>
    ''' Returns True when any of four checks on the parent window succeeds. The flag is only ever
    ''' set and never cleared, so the checks are alternatives, and their order does not change the
    ''' result.
    ''' </summary>
    Public Shared Function CC_IsUnlockDimensions(ByVal oWindow As Window) As Boolean

        If Not oWindow Is Nothing Then
            Dim blnUnlock As Boolean = False
            Dim oModifyIntermediateRails As Dimension
            Dim oModifyIntermediateStiles As Dimension
            Dim oModifyStilesAndRails As Dimension
            ' All checks read the window returned by GetParentWindow with SubUnitTypes.None, so a
            ' sub-unit is judged through its parent's dimensions and answers.
            Dim oParentWindow As Window = CType(GetParentWindow(oWindow, SubUnitTypes.None), Window)

            oModifyStilesAndRails = oParentWindow.Dimensions("Modify Stiles and Rails")
            ' This dimension is compared through CurrentAnswer.ToString(), while the two below
            ' compare CurrentAnswerBackendName. Each check needs the dimension to exist, be
            ' visible and have an answer, and the AndAlso chain tests for Nothing before any
            ' member is read.
            If Not oModifyStilesAndRails Is Nothing AndAlso Not oModifyStilesAndRails.CurrentAnswer Is Nothing AndAlso oModifyStilesAndRails.CurrentAnswer.ToString() = "Yes" AndAlso oModifyStilesAndRails.Visible Then
                blnUnlock = True
            End If

            oModifyIntermediateRails = oParentWindow.Dimensions("Modify Intermediate Rails")
            If Not oModifyIntermediateRails Is Nothing AndAlso oModifyIntermediateRails.Visible AndAlso Not oModifyIntermediateRails.CurrentAnswer Is Nothing AndAlso oModifyIntermediateRails.CurrentAnswerBackendName = "Yes" Then
                blnUnlock = True
            End If

            oModifyIntermediateStiles = oParentWindow.Dimensions("Modify Intermediate Stiles")
            If Not oModifyIntermediateStiles Is Nothing AndAlso oModifyIntermediateStiles.Visible AndAlso Not oModifyIntermediateStiles.CurrentAnswer Is Nothing AndAlso oModifyIntermediateStiles.CurrentAnswerBackendName = "Yes" Then
                blnUnlock = True
            End If

            Dim strPanelStyle As String = GetQuestionCurrentBackEndValue(oParentWindow, "Unit", "Panel Style", True)
            ' And binds tighter than Or, so the condition reads: "Specify", or "Configure Panel
            ' Style", or a folding unit, or a pivot door that is not VistaLuxe AL, or a
            ' multi-slide or sliding door that is also a stile-and-rail overlap product. Or does
            ' not short-circuit, so every predicate here is called.
            If strPanelStyle = "Specify" Or strPanelStyle = "Configure Panel Style" Or CC_IsFoldingDoorOrWindow(oParentWindow) Or CC_IsPivotDoor(oParentWindow) And Not CC_IsVistaLuxeAL(oParentWindow) Or (CC_IsMultiSlide(oParentWindow) Or CC_IsSlidingDoor(oParentWindow)) And IsStileAndRailOverlapProduct(oParentWindow) Then
                blnUnlock = True
            End If

            Return blnUnlock
        End If

        Return False

    End Function

    ''' <summary>
    ''' True when the parent window is a sliding door in one of the same four series that
    ''' CC_WhiteOakThreshold accepts.
    ''' </summary>
    Public Shared Function CC_RunSlidingDoorToStileAndRailDoorWorkflows(ByVal oWindow As Window) As Boolean

        If Not oWindow Is Nothing Then
            ' The parent is obtained as an AWindow and cast to Window for CC_IsSlidingDoor, and
            ' SeriesName is read from the parent rather than from the window passed in.
            Dim oParentWindow As AWindow = GetParentWindow(oWindow, SubUnitTypes.None)
            If CC_IsSlidingDoor(CType(oParentWindow, Window)) AndAlso (oParentWindow.SeriesName = "Heritage Series" Or oParentWindow.SeriesName = "Ultra Series" Or oParentWindow.SeriesName = "Classic Series" Or oParentWindow.SeriesName = "VistaLuxe Collection") Then
                Return True
            End If
        End If

        Return False

    End Function

    ''' <summary>
    ''' Returns True as soon as any glass sub-assembly resolves to a rectangle, rectangle sidelite,
    ''' square or rectangle transom shape. An empty sub-assembly list gives False.
    ''' </summary>
    Public Shared Function CC_IsRectangleGlass(ByVal oWindow As Window) As Boolean

        If Not oWindow Is Nothing Then
            Dim oGlassSubAssemblies As WindowList = GetGlassSubAssemblies(oWindow)
            For Each oGlassWindow As Window In oGlassSubAssemblies
                ' Sub-assemblies whose SubUnitName lacks "Glass", or which hold no glass, are
                ' skipped. Only the first glass item of each remaining one decides its shape, and
                ' the Count check keeps index 0 in range.
                If oGlassWindow.SubUnitName.Contains("Glass") AndAlso oGlassWindow.glass.Count > 0 Then
                    Dim oShape As GeneralShapeParametric
                    Dim oTopWindow As Window

                    oTopWindow = oGlassWindow
                    Do While Not oTopWindow.ParentWindow Is Nothing
                        oTopWindow = CType(oTopWindow.ParentWindow, Window)
                    Loop

                    oShape = New GeneralShapeParametric()
                    ' The shape comes from GenerateADPFromGlass on BillOfMaterials_Glass, called
                    ' through the window's library object with the first glass item.
                    oShape = CType(oWindow.LibraryObject.RunPKLibraryClassFunction(1027, "BillOfMaterials_Glass", "GenerateADPFromGlass", New Object() {oGlassWindow.glass(0)}), GeneralShapeParametric)

                    ' When the generator reports Rectangle but the glass item records a
                    ' non-rectangular GlassShape, the item's own shape replaces it. A generated
                    ' Rectangle therefore counts here only when the glass item is also a
                    ' rectangle.
                    If oShape.Shape = ExtendedShapes.Rectangle And Not oGlassWindow.glass(0).GlassShape = WindowTypes.Rectangle Then
                        oShape.Shape = oGlassWindow.glass(0).GlassShape
                    End If

                    ' A shape outside the listed cases does not end the search; the loop moves on
                    ' to the next sub-assembly.
                    Select Case oShape.Shape
                        Case ExtendedShapes.Rectangle, ExtendedShapes.RectangleSidelite, ExtendedShapes.Square, ExtendedShapes.RectangleTransom
                            Return True
                    End Select
                End If
            Next
        End If

        Return False

    End Function

    ''' <summary>
    ''' Uses the same scan as CC_IsRectangleGlass but matches curved-head shapes: eyebrows,
    ''' segments, circles, half and quarter shapes, ellipses, radius corners, Tudor, Gothic, oval
    ''' and custom radius.
    ''' </summary>
    Public Shared Function CC_IsRadiusHeadGlass(ByVal oWindow As Window) As Boolean

        If Not oWindow Is Nothing Then
            Dim oGlassSubAssemblies As WindowList = GetGlassSubAssemblies(oWindow)
            For Each oGlassWindow As Window In oGlassSubAssemblies
                If oGlassWindow.SubUnitName.Contains("Glass") AndAlso oGlassWindow.glass.Count > 0 Then
                    Dim oShape As GeneralShapeParametric
                    Dim oTopWindow As Window

                    oTopWindow = oGlassWindow
                    Do While Not oTopWindow.ParentWindow Is Nothing
                        oTopWindow = CType(oTopWindow.ParentWindow, Window)
                    Loop

                    oShape = New GeneralShapeParametric()
                    oShape = CType(oWindow.LibraryObject.RunPKLibraryClassFunction(1027, "BillOfMaterials_Glass", "GenerateADPFromGlass", New Object() {oGlassWindow.glass(0)}), GeneralShapeParametric)

                    ' The override matters here: a glass item whose generated shape is Rectangle
                    ' but whose own GlassShape is curved is still recognised, as long as that
                    ' value matches a case below.
                    If oShape.Shape = ExtendedShapes.Rectangle And Not oGlassWindow.glass(0).GlassShape = WindowTypes.Rectangle Then
                        oShape.Shape = oGlassWindow.glass(0).GlassShape
                    End If

                    Select Case oShape.Shape
                        Case ExtendedShapes.Eyebrow, ExtendedShapes.EyebrowNoLegs, ExtendedShapes.ExtendedRadius, ExtendedShapes.Segment, ExtendedShapes.RadiusCorners, ExtendedShapes.HalfCircle, ExtendedShapes.CustomRadius, ExtendedShapes.HalfEllipse, ExtendedShapes.QuarterSegment, ExtendedShapes.QuarterCircle, ExtendedShapes.SegmentNoLegs, ExtendedShapes.Ellipse, ExtendedShapes.QuarterEllipse, ExtendedShapes.Tudor, ExtendedShapes.Circle, ExtendedShapes.CustomRadius, ExtendedShapes.HalfEllipse, ExtendedShapes.QuarterSegment, ExtendedShapes.QuarterCircle, ExtendedShapes.SegmentNoLegs, ExtendedShapes.Ellipse, ExtendedShapes.QuarterEllipse, ExtendedShapes.Tudor, ExtendedShapes.Circle, ExtendedShapes.Gothic, ExtendedShapes.QuarterSegmentNoLegs, ExtendedShapes.Oval
                            Return True
                    End Select
                End If
            Next
        End If

        Return False

    End Function

    ''' <summary>
    ''' Uses the same scan but matches straight-edged, non-rectangular shapes such as triangles,
    ''' polygons, gables, chevrons, trapezoids, parallelograms and custom geometric.
    ''' </summary>
    Public Shared Function CC_IsGeometricGlass(ByVal oWindow As Window) As Boolean

        If Not oWindow Is Nothing Then
            Dim oGlassSubAssemblies As WindowList = GetGlassSubAssemblies(oWindow)
            For Each oGlassWindow As Window In oGlassSubAssemblies
                If oGlassWindow.SubUnitName.Contains("Glass") AndAlso oGlassWindow.glass.Count > 0 Then
                    Dim oShape As GeneralShapeParametric
                    Dim oTopWindow As Window

                    oTopWindow = oGlassWindow
                    Do While Not oTopWindow.ParentWindow Is Nothing
                        oTopWindow = CType(oTopWindow.ParentWindow, Window)
                    Loop

                    oShape = New GeneralShapeParametric()
                    oShape = CType(oWindow.LibraryObject.RunPKLibraryClassFunction(1027, "BillOfMaterials_Glass", "GenerateADPFromGlass", New Object() {oGlassWindow.glass(0)}), GeneralShapeParametric)

                    ' As in the other glass checks, the glass item's own GlassShape takes over
                    ' when the generator returns Rectangle for a piece that is not recorded as a
                    ' rectangle.
                    If oShape.Shape = ExtendedShapes.Rectangle And Not oGlassWindow.glass(0).GlassShape = WindowTypes.Rectangle Then
                        oShape.Shape = oGlassWindow.glass(0).GlassShape
                    End If

                    Select Case oShape.Shape
                        Case ExtendedShapes.Pentagon, ExtendedShapes.Gable, ExtendedShapes.Hexagon, ExtendedShapes.RightTriangle, ExtendedShapes.Triangle, ExtendedShapes.Diamond, ExtendedShapes.Polygon, ExtendedShapes.Chevron, ExtendedShapes.Octagon, ExtendedShapes.CustomGeometric, ExtendedShapes.Parallelogram, ExtendedShapes.Trapezoid
                            Return True
                    End Select
                End If
            Next
        End If

        Return False

    End Function

    ''' <summary>
    ''' True for stand-alone component-part glass whose parent windowset name contains "Custom". The
    ''' AndAlso chain checks ParentWindowset for Nothing before its Name is read, and
    ''' String.Contains compares case-sensitively.
    ''' </summary>
    Public Shared Function CC_IsGSCustomShape(ByVal oWindow As Window) As Boolean

        If Not oWindow Is Nothing AndAlso Not oWindow.ParentWindowset Is Nothing AndAlso CC_IsStandAloneComponentPartsGlass(oWindow) AndAlso oWindow.ParentWindowset.Name.Contains("Custom") Then
            Return True
        End If

        Return False

    End Function

    ''' <summary>
    ''' Matches only Segment. SegmentNoLegs, QuarterSegment and QuarterSegmentNoLegs are separate
    ''' shape values, so glass of those shapes returns False here.
    ''' </summary>
    Public Shared Function CC_IsGSSegment(ByVal oWindow As Window) As Boolean

        If Not oWindow Is Nothing Then
            Dim oGlassSubAssemblies As WindowList = GetGlassSubAssemblies(oWindow)
            For Each oGlassWindow As Window In oGlassSubAssemblies
                If oGlassWindow.SubUnitName.Contains("Glass") AndAlso oGlassWindow.glass.Count > 0 Then
                    Dim oShape As GeneralShapeParametric
                    Dim oTopWindow As Window

                    oTopWindow = oGlassWindow
                    Do While Not oTopWindow.ParentWindow Is Nothing
                        oTopWindow = CType(oTopWindow.ParentWindow, Window)
                    Loop

                    oShape = New GeneralShapeParametric()
                    oShape = CType(oWindow.LibraryObject.RunPKLibraryClassFunction(1027, "BillOfMaterials_Glass", "GenerateADPFromGlass", New Object() {oGlassWindow.glass(0)}), GeneralShapeParametric)

                    If oShape.Shape = ExtendedShapes.Rectangle And Not oGlassWindow.glass(0).GlassShape = WindowTypes.Rectangle Then
                        oShape.Shape = oGlassWindow.glass(0).GlassShape
                    End If

                    Select Case oShape.Shape
                        Case ExtendedShapes.Segment
                            Return True
                    End Select
                End If
            Next
        End If

        Return False

    End Function

    ''' <summary>
    ''' Matches only SegmentNoLegs, so a segment glass with legs returns False; any one qualifying
    ''' glass sub-assembly is enough.
    ''' </summary>
    Public Shared Function CC_IsGSSegmentNoLegs(ByVal oWindow As Window) As Boolean

        If Not oWindow Is Nothing Then
            Dim oGlassSubAssemblies As WindowList = GetGlassSubAssemblies(oWindow)
            For Each oGlassWindow As Window In oGlassSubAssemblies
                If oGlassWindow.SubUnitName.Contains("Glass") AndAlso oGlassWindow.glass.Count > 0 Then
                    Dim oShape As GeneralShapeParametric
                    Dim oTopWindow As Window

                    oTopWindow = oGlassWindow
                    Do While Not oTopWindow.ParentWindow Is Nothing
                        oTopWindow = CType(oTopWindow.ParentWindow, Window)
                    Loop

                    oShape = New GeneralShapeParametric()
                    oShape = CType(oWindow.LibraryObject.RunPKLibraryClassFunction(1027, "BillOfMaterials_Glass", "GenerateADPFromGlass", New Object() {oGlassWindow.glass(0)}), GeneralShapeParametric)

                    If oShape.Shape = ExtendedShapes.Rectangle And Not oGlassWindow.glass(0).GlassShape = WindowTypes.Rectangle Then
                        oShape.Shape = oGlassWindow.glass(0).GlassShape
                    End If

                    Select Case oShape.Shape
                        Case ExtendedShapes.SegmentNoLegs
                            Return True
                    End Select
                End If
            Next
        End If

        Return False

    End Function

    ''' <summary>
    ''' Matches only QuarterSegment; its no-legs variant has its own check below.
    ''' </summary>
    Public Shared Function CC_IsGSQuarterSegment(ByVal oWindow As Window) As Boolean

        If Not oWindow Is Nothing Then
            Dim oGlassSubAssemblies As WindowList = GetGlassSubAssemblies(oWindow)
            For Each oGlassWindow As Window In oGlassSubAssemblies
                If oGlassWindow.SubUnitName.Contains("Glass") AndAlso oGlassWindow.glass.Count > 0 Then
                    Dim oShape As GeneralShapeParametric
                    Dim oTopWindow As Window

                    oTopWindow = oGlassWindow
                    Do While Not oTopWindow.ParentWindow Is Nothing
                        oTopWindow = CType(oTopWindow.ParentWindow, Window)
                    Loop

                    oShape = New GeneralShapeParametric()
                    oShape = CType(oWindow.LibraryObject.RunPKLibraryClassFunction(1027, "BillOfMaterials_Glass", "GenerateADPFromGlass", New Object() {oGlassWindow.glass(0)}), GeneralShapeParametric)

                    If oShape.Shape = ExtendedShapes.Rectangle And Not oGlassWindow.glass(0).GlassShape = WindowTypes.Rectangle Then
                        oShape.Shape = oGlassWindow.glass(0).GlassShape
                    End If

                    Select Case oShape.Shape
                        Case ExtendedShapes.QuarterSegment
                            Return True
                    End Select
                End If
            Next
        End If

        Return False

    End Function

    ''' <summary>
    ''' Matches only QuarterSegmentNoLegs, using the same first-glass-item shape resolution as the
    ''' other glass checks.
    ''' </summary>
    Public Shared Function CC_IsGSQuarterSegmentNoLegs(ByVal oWindow As Window) As Boolean

        If Not oWindow Is Nothing Then
            Dim oGlassSubAssemblies As WindowList = GetGlassSubAssemblies(oWindow)
            For Each oGlassWindow As Window In oGlassSubAssemblies
                If oGlassWindow.SubUnitName.Contains("Glass") AndAlso oGlassWindow.glass.Count > 0 Then
                    Dim oShape As GeneralShapeParametric
                    Dim oTopWindow As Window

                    oTopWindow = oGlassWindow
                    Do While Not oTopWindow.ParentWindow Is Nothing
                        oTopWindow = CType(oTopWindow.ParentWindow, Window)
                    Loop

                    oShape = New GeneralShapeParametric()
                    oShape = CType(oWindow.LibraryObject.RunPKLibraryClassFunction(1027, "BillOfMaterials_Glass", "GenerateADPFromGlass", New Object() {oGlassWindow.glass(0)}), GeneralShapeParametric)

                    If oShape.Shape = ExtendedShapes.Rectangle And Not oGlassWindow.glass(0).GlassShape = WindowTypes.Rectangle Then
                        oShape.Shape = oGlassWindow.glass(0).GlassShape
                    End If

                    Select Case oShape.Shape
                        Case ExtendedShapes.QuarterSegmentNoLegs
                            Return True
                    End Select
                End If
            Next
        End If

        Return False

    End Function

    ''' <summary>
    ''' Matches only HalfCircle. Half-ellipse and quarter-circle glass return False here, although
    ''' CC_IsRadiusHeadGlass accepts them.
    ''' </summary>
    Public Shared Function CC_IsGSHalfCircle(ByVal oWindow As Window) As Boolean

        If Not oWindow Is Nothing Then
            Dim oGlassSubAssemblies As WindowList = GetGlassSubAssemblies(oWindow)
            For Each oGlassWindow As Window In oGlassSubAssemblies
                If oGlassWindow.SubUnitName.Contains("Glass") AndAlso oGlassWindow.glass.Count > 0 Then
                    Dim oShape As GeneralShapeParametric
                    Dim oTopWindow As Window

                    oTopWindow = oGlassWindow
                    Do While Not oTopWindow.ParentWindow Is Nothing
                        oTopWindow = CType(oTopWindow.ParentWindow, Window)
                    Loop

                    oShape = New GeneralShapeParametric()
                    oShape = CType(oWindow.LibraryObject.RunPKLibraryClassFunction(1027, "BillOfMaterials_Glass", "GenerateADPFromGlass", New Object() {oGlassWindow.glass(0)}), GeneralShapeParametric)

                    If oShape.Shape = ExtendedShapes.Rectangle And Not oGlassWindow.glass(0).GlassShape = WindowTypes.Rectangle Then
                        oShape.Shape = oGlassWindow.glass(0).GlassShape
                    End If

                    Select Case oShape.Shape
                        Case ExtendedShapes.HalfCircle
                            Return True
                    End Select
                End If
            Next
        End If

        Return False

    End Function

#End Region

End Class
