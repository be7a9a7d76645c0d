' Boolean predicates that classify a Window for product rules by combining other CC_Is* checks,
' answers to "Unit" questions, names, sizes and shapes. Every function returns False for a Nothing
' window and keeps no state between calls. The segment-head and door-transom checks gather all
' their flags first and then test them in a fixed order. Casement/awning venting looks at the
' topmost ancestor's windowset name and the window's own "Hinging" answer, and the
' special-geometry checks build on it. The glass-shape family converts the first glass of each
' glass sub-assembly to a parametric shape through a library call and looks for one ExtendedShapes
' value.
Imports WeltaRia.AVSAPublicEnums
Imports WeltaRia.Interface
Imports WeltaRia.PKAIProcGridClass
Imports WeltaRia.PKLibrary.CSShape3D
Imports WeltaRia.PKShape3D
Imports WeltaRia.Util
Imports ZALDETIA.Util.Units
Partial Public Class CSSharedFunctions
    Inherits VSAPKLibrary
    ''' <summary>
    ''' Returns True only from one of the Return statements below, so the order of the If/ElseIf
    ''' branches decides the outcome. Once a branch's condition is true, the later ElseIfs in that
    ''' chain are never tried, even if that branch does not return.
    ''' </summary>
    Public Shared Function CC_IsStandardVinylSegHead(ByVal oWindow As Window) As Boolean
        ' ********************************************************************
        ' Handling Required for CSAW venting Headers.
        ' Casement header
        '
        ' Handling Required for stationary Headers.
        ' Fixed G1, E1 and E2 are handled in CC_IsUniqueVinylSegHead(), in this function UD1, UD4 and UD5 are handled
        '******************************       ********************************
        If Not (oWindow Is Nothing) Then
            Dim bCasement As Boolean
            Dim bCasementAwningPicture As Boolean
            Dim bCasementAwningTransom As Boolean
            Dim bDoubleHung As Boolean
            Dim bSingleHung As Boolean
            Dim bSingleHungStudio As Boolean
            Dim bAllStat As Boolean
            Dim bRadiusHead As Boolean
            Dim bEyebrow As Boolean
            Dim bQuarterEyebrow As Boolean
            Dim bHalfRound As Boolean
            Dim bQuarterRound As Boolean
            Dim bStandardRoundTop As Boolean
            Dim rootWin As Window
            Dim bIsVinyl As Boolean
            Dim bIsCustom As Boolean
            Dim sOversized As String
            Dim sSeriesName As String
            ' Climbs the ParentWindow chain to the topmost window; DirectCast throws
            ' InvalidCastException if any ancestor is not a Window.
            rootWin = oWindow
            Do While Not rootWin.ParentWindow Is Nothing
                rootWin = DirectCast(rootWin.ParentWindow, Window)
            Loop

            ' Compared only with the exact text "Oversized" below, so any other answer, including
            ' an empty one, counts as not oversized.
            sOversized = GetQuestionCurrentBackEndValue(oWindow, "Unit", "Nominal Size")
            sSeriesName = oWindow.SeriesName
            ' Every helper runs before any test, so each one is called even when the vinyl gate
            ' below fails.
            bRadiusHead = CC_IsRadiusHead(oWindow)
            bAllStat = CC_IsAllStat(oWindow)
            bEyebrow = CC_IsEyebrow(oWindow)
            bQuarterEyebrow = CC_IsQuarterEyebrow(oWindow)
            bQuarterRound = CC_IsQuarterRound(oWindow)
            bHalfRound = CC_IsHalfRound(oWindow)
            bCasement = CC_IsCasement(oWindow)
            bDoubleHung = CC_IsDoubleHung(oWindow)
            bSingleHung = CC_IsSingleHung(oWindow)
            bStandardRoundTop = CC_IsStandardRoundTop(oWindow)
            bCasementAwningPicture = CC_IsCasementAwningPicture(oWindow)
            bCasementAwningTransom = CC_IsCasementAwningTransom(oWindow)
            bSingleHungStudio = CC_IsSingleHungStudio(oWindow)
            bIsVinyl = CC_IsVinyl(oWindow)
            bIsCustom = CC_IsCustomSizeUnit(oWindow)
            ' Main gate: the unit must be vinyl, not a standard round top, and its series must not
            ' be exactly "Windquest Series"; units that fail here can still pass the ElseIf at the
            ' bottom.
            If bIsVinyl And Not bStandardRoundTop And sSeriesName <> "Windquest Series" Then
                ' Eyebrow casement that is all stationary and not custom sized; the nominal size
                ' is not checked on this path.
                If bEyebrow And bCasement And bAllStat And Not bIsCustom Then
                    Return True
                ElseIf (bEyebrow Or ((bSingleHung Or bSingleHungStudio Or bCasementAwningPicture)) And (bQuarterEyebrow Or bHalfRound Or bQuarterRound)) Then
                    ' If this condition holds but the unit is custom sized, the inner If returns
                    ' nothing, the remaining ElseIfs are skipped, and the function returns False.
                    If (bCasementAwningPicture Or bCasementAwningTransom) And sOversized <> "Oversized" Then
                        If Not bIsCustom Then
                            Return True
                        End If
                    ElseIf bRadiusHead And Not bAllStat And bCasement And sOversized <> "Oversized" Then
                        Return True
                    ElseIf (bCasementAwningPicture Or bAllStat) And sOversized <> "Oversized" And (bEyebrow Or bQuarterEyebrow Or bHalfRound Or bQuarterRound) And sSeriesName <> "Windquest" And Not (bSingleHungStudio And bIsCustom) Then
                        Return True
                    ElseIf bRadiusHead And bSingleHung Then
                        Return True
                    End If
                End If
            ElseIf bIsVinyl And (bSingleHung And bRadiusHead) Then
                Return True
            End If
        End If
        ' Nothing window, non-vinyl unit, or no branch returned True.
        Return False
    End Function

    ''' <summary>
    ''' Every condition must hold: a sliding or swinging door transom, a model answer of one of the
    ''' two "Match ... Profile" values, frame "Sash Set", width and height each at most 72, not a
    ''' standard round top, and not special geometry. Example: 72 by 48 passes, but 72.5 wide fails.
    ''' </summary>
    Public Shared Function CC_CsmtProfileDoorTransom(ByVal oWindow As Window) As Boolean
        If Not (oWindow Is Nothing) Then
            Dim bSlidingDoorframeProfile As Boolean = False
            Dim bSlidingDoorTransom As Boolean
            Dim bSwingDoorTransom As Boolean
            Dim bSpecialGeo As Boolean
            Dim bStandardRoundTop As Boolean
            Dim sModel As String
            Dim sFrame As String

            ' These flags come from other checks; bSpecialGeo reaches through CC_IsSpecialGeo into
            ' both the stationary and venting special-geometry checks.
            bSlidingDoorTransom = CC_IsSlidingDoorTransom(oWindow)
            bSwingDoorTransom = CC_IsSwingingDoorTransom(oWindow)
            bSpecialGeo = CC_IsSpecialGeo(oWindow)
            bStandardRoundTop = CC_IsStandardRoundTop(oWindow)

            ' Both answers must match their literals exactly; a different spelling or an empty
            ' answer makes the check False.
            sModel = GetQuestionCurrentBackEndValue(oWindow, "Unit", "Model", True)
            sFrame = GetQuestionCurrentBackEndValue(oWindow, "Unit", "Frame Type", True)
            If ((bSlidingDoorTransom Or bSwingDoorTransom)) And ((sModel = "Match Crank Out Profile") Or _
            (sModel = "Match Push Out Profile")) And sFrame = "Sash Set" And oWindow.Width <= 72.0F And _
            oWindow.Height <= 72.0F And Not bStandardRoundTop And Not bSpecialGeo Then
                Return True
            End If
        End If
        Return False
    End Function

    ''' <summary>
    ''' Two inputs feed the result: the product family comes from the topmost ancestor and the
    ''' hinging from this window itself. Both must agree for True.
    ''' </summary>
    Public Shared Function CC_IsAnyCSAWVenting(ByVal oWindow As Window) As Boolean
        If Not (oWindow Is Nothing) Then
            Dim sHinging As String
            Dim rootWin As Window
            Dim bIsCasementProduct As Boolean

            ' Walks up to the root so that a nested sub-window takes its casement/awning family
            ' from the outermost window's windowset.
            rootWin = oWindow
            Do While Not rootWin.ParentWindow Is Nothing
                rootWin = DirectCast(rootWin.ParentWindow, Window)
            Loop

            bIsCasementProduct = False
            ' Accepted hinging answers are "Left", "Right" and "Venting" or their single letters
            ' "L", "R" and "V". Any other answer, including an empty one, gives False.
            sHinging = GetQuestionCurrentBackEndValue(oWindow, "Unit", "Hinging", True)
            If CC_IsCasementProduct(rootWin) Then
                bIsCasementProduct = True
            End If
            If bIsCasementProduct And (sHinging = "Left" Or _
            sHinging = "Right" Or _
            sHinging = "Venting" Or _
            sHinging = "L" Or _
            sHinging = "R" Or _
            sHinging = "V") Then
                Return True
            End If
        End If
        Return False
    End Function

    'Function to check CSAW
    Public Shared Function CC_IsCasementProduct(ByVal oWindow As Window) As Boolean
        If Not (oWindow Is Nothing) Then
            If (Not oWindow.ParentWindowset Is Nothing) Then
                If oWindow.ParentWindowset.Name.Contains("Casement") Or oWindow.ParentWindowset.Name.Contains("Awning") Or oWindow.ParentWindowset.Name.Contains("CS/AW") Then
                    Return True
                End If
            End If
        End If
        Return False
    End Function
    ''' <summary>
    ''' True when either special-geometry variant matches. Both are always evaluated: the vent check
    ''' first, then the stat check.
    ''' </summary>
    Public Shared Function CC_IsSpecialGeo(ByVal oWindow As Window) As Boolean

        If Not (oWindow Is Nothing) Then
            Dim rootWin As Window
            rootWin = oWindow
            Do While Not rootWin.ParentWindow Is Nothing
                rootWin = DirectCast(rootWin.ParentWindow, Window)
            Loop

            Dim bSpecialGeoStat As Boolean
            Dim bSpecialGeoVent As Boolean

            bSpecialGeoVent = CC_IsSpecialGeoVent(oWindow)
            bSpecialGeoStat = CC_IsSpecialGeoStat(oWindow)
            If bSpecialGeoStat Or bSpecialGeoVent Then
                Return True
            End If
        End If
        Return False

    End Function
    ''' <summary>
    ''' Needs three things: this window's own windowset is casement/awning, CC_IsAnyCSAWVenting
    ''' holds (which checks the root's windowset and this window's hinging), and the window shape is
    ''' one of the twelve listed. Any other shape leaves the Select and returns False.
    ''' </summary>
    Public Shared Function CC_IsSpecialGeoVent(ByVal oWindow As Window) As Boolean
        If Not (oWindow Is Nothing) Then
            Dim bIsCasementProduct As Boolean
            Dim rootWin As Window
            rootWin = oWindow
            Do While Not rootWin.ParentWindow Is Nothing
                rootWin = DirectCast(rootWin.ParentWindow, Window)
            Loop

            bIsCasementProduct = CC_IsCasementProduct(oWindow)
            Dim bIsAnyVenting As Boolean
            bIsAnyVenting = CC_IsAnyCSAWVenting(oWindow)
            If bIsCasementProduct Then
                If bIsAnyVenting Then
                    ' Uses the window-level WindowTypes shape, unlike the CC_IsGS* checks below,
                    ' which inspect the shape of the glass.
                    Select Case oWindow.Shape
                        Case WeltaRia.WindowTypes.Octagonal, WeltaRia.WindowTypes.HalfOctagon, WeltaRia.WindowTypes.LandscapeDiamond2, WeltaRia.WindowTypes.RtTriangle, WeltaRia.WindowTypes.Pentoid, WeltaRia.WindowTypes.IsoscelesTriangle, WeltaRia.WindowTypes.Parallelogram, WeltaRia.WindowTypes.AeroVue, WeltaRia.WindowTypes.RHTransomRemToRect, WeltaRia.WindowTypes.LHTransomRemToRect, WeltaRia.WindowTypes.DoubleClippedCorner, WeltaRia.WindowTypes.ClippedCorner
                            Return True
                    End Select
                End If
            End If

        End If
        Return False
    End Function

    ''' <summary>
    ''' Scans each glass sub-assembly and returns True on the first whose converted glass shape is
    ''' Gothic. An empty list, or sub-assemblies with no glass, give False. The functions that
    ''' follow repeat this scan and differ only in the ExtendedShapes value they look for.
    ''' </summary>
    Public Shared Function CC_IsGSGothic(ByVal oWindow As Window) As Boolean
        If Not (oWindow Is Nothing) Then
            Dim glassSubAssmList As WindowList = GetGlassSubAssemblies(oWindow)
            For Each gsa As Window In glassSubAssmList

                ' Skips sub-assemblies whose SubUnitName lacks "Glass" or that hold no glass;
                ' AndAlso keeps glass.Count from being read for names that fail. Only glass item 0
                ' of each sub-assembly is examined.
                If gsa.SubUnitName.Contains("Glass") AndAlso gsa.glass.Count > 0 Then
                    Dim rootWin As Window
                    rootWin = gsa
                    Do While Not rootWin.ParentWindow Is Nothing
                        rootWin = DirectCast(rootWin.ParentWindow, Window)
                    Loop
                    Dim cPoly As GeneralShapeParametric = New GeneralShapeParametric

                    ' The New instance above is replaced by the value this library call returns;
                    ' the first glass is passed as a one-element Object array.
                    cPoly = oWindow.LibraryObject.RunPKLibraryClassFunction(1027, "BillOfMaterials_Glass", "GenerateADPFromGlass", New Object(0) {gsa.glass.Item(0)})


                    ' When the converter reports NarrowStory, the glass's own GlassShape replaces
                    ' it unless that value is 1. With GlassShape 1 the shape stays NarrowStory and
                    ' matches none of the shapes these checks look for.
                    If cPoly.Shape = ExtendedShapes.NarrowStory And gsa.glass.Item(0).GlassShape <> 1 Then
                        cPoly.Shape = gsa.glass.Item(0).GlassShape
                    End If

                    ' Non-matching glass just moves the loop on, so one matching sub-assembly
                    ' anywhere in the list is enough.
                    Select Case cPoly.Shape
                        Case ExtendedShapes.Gothic
                            Return True
                        Case Else

                    End Select
                End If
            Next
        End If
        Return False
    End Function
    ''' <summary>
    ''' Same scan, matching ExtendedShapes.GothicNoLegs. A glass reported as Gothic does not count
    ''' here, so a single glass satisfies at most one of the two Gothic checks.
    ''' </summary>
    Public Shared Function CC_IsGSGothicNoLegs(ByVal oWindow As Window) As Boolean
        If Not (oWindow Is Nothing) Then
            Dim glassSubAssmList As WindowList = GetGlassSubAssemblies(oWindow)
            For Each gsa As Window In glassSubAssmList

                If gsa.SubUnitName.Contains("Glass") AndAlso gsa.glass.Count > 0 Then
                    Dim rootWin As Window
                    rootWin = gsa
                    Do While Not rootWin.ParentWindow Is Nothing
                        rootWin = DirectCast(rootWin.ParentWindow, Window)
                    Loop
                    Dim cPoly As GeneralShapeParametric = New GeneralShapeParametric

                    cPoly = oWindow.LibraryObject.RunPKLibraryClassFunction(1027, "BillOfMaterials_Glass", "GenerateADPFromGlass", New Object(0) {gsa.glass.Item(0)})


                    If cPoly.Shape = ExtendedShapes.NarrowStory And gsa.glass.Item(0).GlassShape <> 1 Then
                        cPoly.Shape = gsa.glass.Item(0).GlassShape
                    End If

                    Select Case cPoly.Shape
                        Case ExtendedShapes.GothicNoLegs
                            Return True
                        Case Else

                    End Select
                End If
            Next
        End If
        Return False
    End Function
    ''' <summary>
    ''' Same scan, matching ExtendedShapes.Circle. A glass can reach this shape either from the
    ''' converter directly or through the NarrowStory override from its GlassShape.
    ''' </summary>
    Public Shared Function CC_IsGSFullCircle(ByVal oWindow As Window) As Boolean
        If Not (oWindow Is Nothing) Then
            Dim glassSubAssmList As WindowList = GetGlassSubAssemblies(oWindow)
            For Each gsa As Window In glassSubAssmList

                If gsa.SubUnitName.Contains("Glass") AndAlso gsa.glass.Count > 0 Then
                    Dim rootWin As Window
                    rootWin = gsa
                    Do While Not rootWin.ParentWindow Is Nothing
                        rootWin = DirectCast(rootWin.ParentWindow, Window)
                    Loop
                    Dim cPoly As GeneralShapeParametric = New GeneralShapeParametric

                    cPoly = oWindow.LibraryObject.RunPKLibraryClassFunction(1027, "BillOfMaterials_Glass", "GenerateADPFromGlass", New Object(0) {gsa.glass.Item(0)})


                    If cPoly.Shape = ExtendedShapes.NarrowStory And gsa.glass.Item(0).GlassShape <> 1 Then
                        cPoly.Shape = gsa.glass.Item(0).GlassShape
                    End If

                    Select Case cPoly.Shape
                        Case ExtendedShapes.Circle
                            Return True
                        Case Else

                    End Select
                End If
            Next
        End If
        Return False
    End Function
    ''' <summary>
    ''' Same scan, matching ExtendedShapes.Oval; a Circle glass is a different value and does not
    ''' satisfy this check.
    ''' </summary>
    Public Shared Function CC_IsGSOval(ByVal oWindow As Window) As Boolean
        If Not (oWindow Is Nothing) Then
            Dim glassSubAssmList As WindowList = GetGlassSubAssemblies(oWindow)
            For Each gsa As Window In glassSubAssmList

                If gsa.SubUnitName.Contains("Glass") AndAlso gsa.glass.Count > 0 Then
                    Dim rootWin As Window
                    rootWin = gsa
                    Do While Not rootWin.ParentWindow Is Nothing
                        rootWin = DirectCast(rootWin.ParentWindow, Window)
                    Loop
                    Dim cPoly As GeneralShapeParametric = New GeneralShapeParametric

                    cPoly = oWindow.LibraryObject.RunPKLibraryClassFunction(1027, "BillOfMaterials_Glass", "GenerateADPFromGlass", New Object(0) {gsa.glass.Item(0)})


                    If cPoly.Shape = ExtendedShapes.NarrowStory And gsa.glass.Item(0).GlassShape <> 1 Then
                        cPoly.Shape = gsa.glass.Item(0).GlassShape
                    End If

                    Select Case cPoly.Shape
                        Case ExtendedShapes.Oval
                            Return True
                        Case Else

                    End Select
                End If
            Next
        End If
        Return False
    End Function

    ''' <summary>
    ''' Same scan, matching ExtendedShapes.Pentoid on the glass. This is separate from the
    ''' window-level Pentoid shape tested in CC_IsSpecialGeoVent.
    ''' </summary>
    Public Shared Function CC_IsGSPentoid(ByVal oWindow As Window) As Boolean
        If Not (oWindow Is Nothing) Then
            Dim glassSubAssmList As WindowList = GetGlassSubAssemblies(oWindow)
            For Each gsa As Window In glassSubAssmList

                If gsa.SubUnitName.Contains("Glass") AndAlso gsa.glass.Count > 0 Then
                    Dim rootWin As Window
                    rootWin = gsa
                    Do While Not rootWin.ParentWindow Is Nothing
                        rootWin = DirectCast(rootWin.ParentWindow, Window)
                    Loop
                    Dim cPoly As GeneralShapeParametric = New GeneralShapeParametric

                    cPoly = oWindow.LibraryObject.RunPKLibraryClassFunction(1027, "BillOfMaterials_Glass", "GenerateADPFromGlass", New Object(0) {gsa.glass.Item(0)})


                    If cPoly.Shape = ExtendedShapes.NarrowStory And gsa.glass.Item(0).GlassShape <> 1 Then
                        cPoly.Shape = gsa.glass.Item(0).GlassShape
                    End If

                    Select Case cPoly.Shape
                        Case ExtendedShapes.Pentoid
                            Return True
                        Case Else

                    End Select
                End If
            Next
        End If
        Return False
    End Function
    ''' <summary>
    ''' Same scan, matching ExtendedShapes.Trapezon.
    ''' </summary>
    Public Shared Function CC_IsGSTrapezoid(ByVal oWindow As Window) As Boolean
        If Not (oWindow Is Nothing) Then
            Dim glassSubAssmList As WindowList = GetGlassSubAssemblies(oWindow)
            For Each gsa As Window In glassSubAssmList

                If gsa.SubUnitName.Contains("Glass") AndAlso gsa.glass.Count > 0 Then
                    Dim rootWin As Window
                    rootWin = gsa
                    Do While Not rootWin.ParentWindow Is Nothing
                        rootWin = DirectCast(rootWin.ParentWindow, Window)
                    Loop
                    Dim cPoly As GeneralShapeParametric = New GeneralShapeParametric

                    cPoly = oWindow.LibraryObject.RunPKLibraryClassFunction(1027, "BillOfMaterials_Glass", "GenerateADPFromGlass", New Object(0) {gsa.glass.Item(0)})


                    If cPoly.Shape = ExtendedShapes.NarrowStory And gsa.glass.Item(0).GlassShape <> 1 Then
                        cPoly.Shape = gsa.glass.Item(0).GlassShape
                    End If

                    Select Case cPoly.Shape
                        Case ExtendedShapes.Trapezon
                            Return True
                        Case Else

                    End Select
                End If
            Next
        End If
        Return False
    End Function
    ''' <summary>
    ''' Same scan, matching ExtendedShapes.RectangleTriangle.
    ''' </summary>
    Public Shared Function CC_IsGSRightTriangle(ByVal oWindow As Window) As Boolean
        If Not (oWindow Is Nothing) Then
            Dim glassSubAssmList As WindowList = GetGlassSubAssemblies(oWindow)
            For Each gsa As Window In glassSubAssmList

                If gsa.SubUnitName.Contains("Glass") AndAlso gsa.glass.Count > 0 Then
                    Dim rootWin As Window
                    rootWin = gsa
                    Do While Not rootWin.ParentWindow Is Nothing
                        rootWin = DirectCast(rootWin.ParentWindow, Window)
                    Loop
                    Dim cPoly As GeneralShapeParametric = New GeneralShapeParametric

                    cPoly = oWindow.LibraryObject.RunPKLibraryClassFunction(1027, "BillOfMaterials_Glass", "GenerateADPFromGlass", New Object(0) {gsa.glass.Item(0)})


                    If cPoly.Shape = ExtendedShapes.NarrowStory And gsa.glass.Item(0).GlassShape <> 1 Then
                        cPoly.Shape = gsa.glass.Item(0).GlassShape
                    End If

                    Select Case cPoly.Shape
                        Case ExtendedShapes.RectangleTriangle
                            Return True
                        Case Else

                    End Select
                End If
            Next
        End If
        Return False

    End Function
    ''' <summary>
    ''' Same scan, matching ExtendedShapes.IsoTriangle.
    ''' </summary>
    Public Shared Function CC_IsGSIsoscelesTriangle(ByVal oWindow As Window) As Boolean
        If Not (oWindow Is Nothing) Then
            Dim glassSubAssmList As WindowList = GetGlassSubAssemblies(oWindow)
            For Each gsa As Window In glassSubAssmList

                If gsa.SubUnitName.Contains("Glass") AndAlso gsa.glass.Count > 0 Then
                    Dim rootWin As Window
                    rootWin = gsa
                    Do While Not rootWin.ParentWindow Is Nothing
                        rootWin = DirectCast(rootWin.ParentWindow, Window)
                    Loop
                    Dim cPoly As GeneralShapeParametric = New GeneralShapeParametric

                    cPoly = oWindow.LibraryObject.RunPKLibraryClassFunction(1027, "BillOfMaterials_Glass", "GenerateADPFromGlass", New Object(0) {gsa.glass.Item(0)})


                    If cPoly.Shape = ExtendedShapes.NarrowStory And gsa.glass.Item(0).GlassShape <> 1 Then
                        cPoly.Shape = gsa.glass.Item(0).GlassShape
                    End If

                    Select Case cPoly.Shape
                        Case ExtendedShapes.IsoTriangle
                            Return True
                        Case Else

                    End Select
                End If
            Next
        End If
        Return False
    End Function

    ''' <summary>
    ''' Same scan, matching ExtendedShapes.Octagon on the glass of any sub-assembly, independent of
    ''' the window's own WindowTypes shape.
    ''' </summary>
    Public Shared Function CC_IsGSOctagon(ByVal oWindow As Window) As Boolean
        If Not (oWindow Is Nothing) Then
            Dim glassSubAssmList As WindowList = GetGlassSubAssemblies(oWindow)
            For Each gsa As Window In glassSubAssmList

                If gsa.SubUnitName.Contains("Glass") AndAlso gsa.glass.Count > 0 Then
                    Dim rootWin As Window
                    rootWin = gsa
                    Do While Not rootWin.ParentWindow Is Nothing
                        rootWin = DirectCast(rootWin.ParentWindow, Window)
                    Loop
                    Dim cPoly As GeneralShapeParametric = New GeneralShapeParametric

                    cPoly = oWindow.LibraryObject.RunPKLibraryClassFunction(1027, "BillOfMaterials_Glass", "GenerateADPFromGlass", New Object(0) {gsa.glass.Item(0)})


                    If cPoly.Shape = ExtendedShapes.NarrowStory And gsa.glass.Item(0).GlassShape <> 1 Then
                        cPoly.Shape = gsa.glass.Item(0).GlassShape
                    End If

                    Select Case cPoly.Shape
                        Case ExtendedShapes.Octagon
                            Return True
                        Case Else

                    End Select
                End If
            Next
        End If
        Return False
    End Function
    ''' <summary>
    ''' Same scan, matching ExtendedShapes.ClippedCorner. A DoubleClippedCorner glass is a different
    ''' value and does not count here.
    ''' </summary>
    Public Shared Function CC_IsGSClippedCorner(ByVal oWindow As Window) As Boolean
        If Not (oWindow Is Nothing) Then
            Dim glassSubAssmList As WindowList = GetGlassSubAssemblies(oWindow)
            For Each gsa As Window In glassSubAssmList

                If gsa.SubUnitName.Contains("Glass") AndAlso gsa.glass.Count > 0 Then
                    Dim rootWin As Window
                    rootWin = gsa
                    Do While Not rootWin.ParentWindow Is Nothing
                        rootWin = DirectCast(rootWin.ParentWindow, Window)
                    Loop
                    Dim cPoly As GeneralShapeParametric = New GeneralShapeParametric

                    cPoly = oWindow.LibraryObject.RunPKLibraryClassFunction(1027, "BillOfMaterials_Glass", "GenerateADPFromGlass", New Object(0) {gsa.glass.Item(0)})


                    If cPoly.Shape = ExtendedShapes.NarrowStory And gsa.glass.Item(0).GlassShape <> 1 Then
                        cPoly.Shape = gsa.glass.Item(0).GlassShape
                    End If

                    Select Case cPoly.Shape
                        Case ExtendedShapes.ClippedCorner
                            Return True
                        Case Else

                    End Select
                End If
            Next
        End If
        Return False
    End Function
    ''' <summary>
    ''' Same scan, matching ExtendedShapes.DoubleClippedCorner only.
    ''' </summary>
    Public Shared Function CC_IsGSDoubleClippedCorner(ByVal oWindow As Window) As Boolean
        If Not (oWindow Is Nothing) Then
            Dim glassSubAssmList As WindowList = GetGlassSubAssemblies(oWindow)
            For Each gsa As Window In glassSubAssmList

                If gsa.SubUnitName.Contains("Glass") AndAlso gsa.glass.Count > 0 Then
                    Dim rootWin As Window
                    rootWin = gsa
                    Do While Not rootWin.ParentWindow Is Nothing
                        rootWin = DirectCast(rootWin.ParentWindow, Window)
                    Loop
                    Dim cPoly As GeneralShapeParametric = New GeneralShapeParametric

                    cPoly = oWindow.LibraryObject.RunPKLibraryClassFunction(1027, "BillOfMaterials_Glass", "GenerateADPFromGlass", New Object(0) {gsa.glass.Item(0)})


                    If cPoly.Shape = ExtendedShapes.NarrowStory And gsa.glass.Item(0).GlassShape <> 1 Then
                        cPoly.Shape = gsa.glass.Item(0).GlassShape
                    End If

                    Select Case cPoly.Shape
                        Case ExtendedShapes.DoubleClippedCorner
                            Return True
                        Case Else

                    End Select
                End If
            Next
        End If
        Return False
    End Function
    ''' <summary>
    ''' Same scan, matching ExtendedShapes.Parallelogram. As in every function of this family, only
    ''' the first glass of each qualifying sub-assembly is converted and tested.
    ''' </summary>
    Public Shared Function CC_IsGSParallelogram(ByVal oWindow As Window) As Boolean
        If Not (oWindow Is Nothing) Then
            Dim glassSubAssmList As WindowList = GetGlassSubAssemblies(oWindow)
            For Each gsa As Window In glassSubAssmList

                If gsa.SubUnitName.Contains("Glass") AndAlso gsa.glass.Count > 0 Then
                    Dim rootWin As Window
                    rootWin = gsa
                    Do While Not rootWin.ParentWindow Is Nothing
                        rootWin = DirectCast(rootWin.ParentWindow, Window)
                    Loop
                    Dim cPoly As GeneralShapeParametric = New GeneralShapeParametric

                    cPoly = oWindow.LibraryObject.RunPKLibraryClassFunction(1027, "BillOfMaterials_Glass", "GenerateADPFromGlass", New Object(0) {gsa.glass.Item(0)})


                    If cPoly.Shape = ExtendedShapes.NarrowStory And gsa.glass.Item(0).GlassShape <> 1 Then
                        cPoly.Shape = gsa.glass.Item(0).GlassShape
                    End If

                    Select Case cPoly.Shape
                        Case ExtendedShapes.Parallelogram
                            Return True
                        Case Else

                    End Select
                End If
            Next
        End If
        ' Reached for a Nothing window, an empty sub-assembly list, or when no first glass
        ' converts to a parallelogram.
        Return False
    End Function

End Class
