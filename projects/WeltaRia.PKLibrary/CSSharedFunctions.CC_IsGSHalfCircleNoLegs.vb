' Answers yes/no questions about a Window's shape. Each function is Shared, returns False for
' Nothing, and otherwise tests one condition. The glass-shape checks list the glass sub-assemblies
' and have the library generate a parametric shape for each glass pane. They stop at the first
' pane whose resolved shape matches. The plain checks compare Window.Shape against one or more
' WindowTypes members. CC_IsSpecialRadius and CC_IsSpecialGeoStat combine many of these predicates
' with unit option answers and the outermost parent window's shape, so changing one shape test can
' shift their results. None of these functions keeps state of its own between calls.
Imports WeltaRia
Imports ZALDETIA.DataAccessInterface
Imports WeltaRia.VSAPKLibrary
Imports ZALDETIA.PrintingInterface
Imports WeltaRia.CommonLibrary
Imports WeltaRia.ClassLibrary
Partial Public Class CSSharedFunctions
    Inherits VSAPKLibrary

#Region "Specific Shapes"
    ''' <summary>
    ''' Returns True as soon as any glass pane under any glass sub-assembly of oWindow resolves to
    ''' ExtendedShapes.GsHalfCircleNoLegs. The four CC_IsGS functions that follow repeat the same
    ''' scan with a different target shape, so a change to how the shape is resolved usually belongs
    ''' in all five.
    ''' </summary>
    Public Shared Function CC_IsGSHalfCircleNoLegs(ByVal oWindow As Window) As Boolean

        Const sFUNCTION_NAME As String = "CC_IsGSHalfCircleNoLegs:"

        ' Nothing input skips the scan and falls through to the final Return False.
        If Not oWindow Is Nothing Then

            Dim oGlass As Glass = Nothing
            Dim oGlassSubWindow As Window = Nothing
            Dim oWindowList As WindowList = Nothing

            ' The candidate sub-windows come from GetGlassSubAssemblies, and each entry is
            ' filtered again by name just below.
            oWindowList = CSSharedFunctions.GetGlassSubAssemblies(oWindow)

            For Each eachSubWindow As Window In oWindowList

                ' String.Contains is ordinal and case-sensitive, so only sub-windows whose
                ' SubUnitName holds "Glass" in exactly that casing are examined. Other sub-windows
                ' are ignored even if they carry glass.
                If eachSubWindow.SubUnitName.Contains("Glass") Then

                    ' A sub-window with no glass is skipped.
                    If eachSubWindow.glass.Count > 0 Then

                        ' Each pane is checked in turn, and one matching pane among several is
                        ' enough for True.
                        For Each eachGlass As Glass In eachSubWindow.glass

                            Dim oHoleParentWindow As Window = eachSubWindow
                            While Not oHoleParentWindow.ParentWindow Is Nothing
                                oHoleParentWindow = oHoleParentWindow.ParentWindow
                            End While

                            Dim oADP As New GeneralShapeParametric
                            ' The library function is invoked late-bound by class and method name,
                            ' so a renamed target is not caught at compile time. The returned
                            ' parametric object replaces the freshly created instance and supplies
                            ' the shape tested below.
                            oADP = oWindow.LibraryObject.RunPKLibraryClassFunction(LIBRARY_TYPE.ParadigmPlus, _
                                                                                   "BillOfMaterials_Glass", _
                                                                                   "GenerateADPFromGlass", _
                                                                                   New Object() {eachGlass})

                            ' When generation yields Unknown, the pane's own GlassShape is used
                            ' instead. This relies on its WindowTypes value carrying over into the
                            ' ExtendedShapes field. A UserDraw pane keeps Unknown and so can never
                            ' match. Example: Unknown from the library with GlassShape UserDraw
                            ' leaves Shape as Unknown, the Select falls to Case Else, and the loop
                            ' moves to the next pane.
                            If oADP.Shape = ExtendedShapes.Unknown And Not eachGlass.GlassShape = WindowTypes.UserDraw Then
                                oADP.Shape = eachGlass.GlassShape
                            End If

                            ' Only the target shape returns. Every other shape, including Unknown,
                            ' lets the loops carry on.
                            Select Case oADP.Shape
                                Case ExtendedShapes.GsHalfCircleNoLegs
                                    Return True
                                Case Else
                                    'Do Nothing
                            End Select

                        Next

                    End If

                End If

            Next

        End If

        ' Reached for Nothing input, an empty sub-assembly list, sub-windows without "Glass" in
        ' their name or without glass, or when no pane matched.
        Return False

    End Function

    ''' <summary>
    ''' Same pane-by-pane scan as CC_IsGSHalfCircleNoLegs, but returns True only when a pane
    ''' resolves to ExtendedShapes.GSQuarterCircleHorizontal.
    ''' </summary>
    Public Shared Function CC_IsGSQuarterCircle(ByVal oWindow As Window) As Boolean

        Const sFUNCTION_NAME As String = "CC_IsGSQuarterCircle:"

        If Not oWindow Is Nothing Then

            Dim oGlass As Glass = Nothing
            Dim oGlassSubWindow As Window = Nothing
            Dim oWindowList As WindowList = Nothing

            oWindowList = CSSharedFunctions.GetGlassSubAssemblies(oWindow)

            For Each eachSubWindow As Window In oWindowList

                If eachSubWindow.SubUnitName.Contains("Glass") Then

                    If eachSubWindow.glass.Count > 0 Then

                        For Each eachGlass As Glass In eachSubWindow.glass

                            Dim oHoleParentWindow As Window = eachSubWindow
                            While Not oHoleParentWindow.ParentWindow Is Nothing
                                oHoleParentWindow = oHoleParentWindow.ParentWindow
                            End While

                            Dim oADP As New GeneralShapeParametric
                            oADP = oWindow.LibraryObject.RunPKLibraryClassFunction(LIBRARY_TYPE.ParadigmPlus, _
                                                                                   "BillOfMaterials_Glass", _
                                                                                   "GenerateADPFromGlass", _
                                                                                   New Object() {eachGlass})

                            ' Same fallback as in CC_IsGSHalfCircleNoLegs: an Unknown result takes
                            ' the pane's GlassShape unless that shape is UserDraw.
                            If oADP.Shape = ExtendedShapes.Unknown And Not eachGlass.GlassShape = WindowTypes.UserDraw Then
                                oADP.Shape = eachGlass.GlassShape
                            End If

                            Select Case oADP.Shape
                                Case ExtendedShapes.GSQuarterCircleHorizontal
                                    Return True
                                Case Else
                                    'Do Nothing
                            End Select

                        Next

                    End If

                End If

            Next

        End If

        Return False

    End Function

    ''' <summary>
    ''' Same scan again, returning True only for ExtendedShapes.GSQuarterCircleVertical. It differs
    ''' from CC_IsGSQuarterCircle only in matching the Vertical member where that one matches the
    ''' Horizontal member.
    ''' </summary>
    Public Shared Function CC_IsGSQuarterCircleNoLegs(ByVal oWindow As Window) As Boolean

        Const sFUNCTION_NAME As String = "CC_IsGSQuarterCircleNoLegs:"

        If Not oWindow Is Nothing Then

            Dim oGlass As Glass = Nothing
            Dim oGlassSubWindow As Window = Nothing
            Dim oWindowList As WindowList = Nothing

            oWindowList = CSSharedFunctions.GetGlassSubAssemblies(oWindow)

            For Each eachSubWindow As Window In oWindowList

                If eachSubWindow.SubUnitName.Contains("Glass") Then

                    If eachSubWindow.glass.Count > 0 Then

                        For Each eachGlass As Glass In eachSubWindow.glass

                            Dim oHoleParentWindow As Window = eachSubWindow
                            While Not oHoleParentWindow.ParentWindow Is Nothing
                                oHoleParentWindow = oHoleParentWindow.ParentWindow
                            End While

                            Dim oADP As New GeneralShapeParametric
                            oADP = oWindow.LibraryObject.RunPKLibraryClassFunction(LIBRARY_TYPE.ParadigmPlus, _
                                                                                   "BillOfMaterials_Glass", _
                                                                                   "GenerateADPFromGlass", _
                                                                                   New Object() {eachGlass})

                            If oADP.Shape = ExtendedShapes.Unknown And Not eachGlass.GlassShape = WindowTypes.UserDraw Then
                                oADP.Shape = eachGlass.GlassShape
                            End If

                            Select Case oADP.Shape
                                Case ExtendedShapes.GSQuarterCircleVertical
                                    Return True
                                Case Else
                                    'Do Nothing
                            End Select

                        Next

                    End If

                End If

            Next

        End If

        Return False

    End Function

    ''' <summary>
    ''' Same scan, returning True only when a pane resolves to ExtendedShapes.GSEllipseLegs.
    ''' </summary>
    Public Shared Function CC_IsGSElliptical(ByVal oWindow As Window) As Boolean

        Const sFUNCTION_NAME As String = "CC_IsGSElliptical:"

        If Not oWindow Is Nothing Then

            Dim oGlass As Glass = Nothing
            Dim oGlassSubWindow As Window = Nothing
            Dim oWindowList As WindowList = Nothing

            oWindowList = CSSharedFunctions.GetGlassSubAssemblies(oWindow)

            For Each eachSubWindow As Window In oWindowList

                If eachSubWindow.SubUnitName.Contains("Glass") Then

                    If eachSubWindow.glass.Count > 0 Then

                        For Each eachGlass As Glass In eachSubWindow.glass

                            Dim oHoleParentWindow As Window = eachSubWindow
                            While Not oHoleParentWindow.ParentWindow Is Nothing
                                oHoleParentWindow = oHoleParentWindow.ParentWindow
                            End While

                            Dim oADP As New GeneralShapeParametric
                            oADP = oWindow.LibraryObject.RunPKLibraryClassFunction(LIBRARY_TYPE.ParadigmPlus, _
                                                                                   "BillOfMaterials_Glass", _
                                                                                   "GenerateADPFromGlass", _
                                                                                   New Object() {eachGlass})

                            If oADP.Shape = ExtendedShapes.Unknown And Not eachGlass.GlassShape = WindowTypes.UserDraw Then
                                oADP.Shape = eachGlass.GlassShape
                            End If
                            Select Case oADP.Shape
                                Case ExtendedShapes.GSEllipseLegs
                                    Return True
                                Case Else
                                    'Do Nothing
                            End Select

                        Next

                    End If

                End If

            Next

        End If

        Return False

    End Function

    ''' <summary>
    ''' Same scan, returning True only for ExtendedShapes.GSEllipse. A pane resolving to
    ''' GSEllipseLegs matches CC_IsGSElliptical instead, never this function.
    ''' </summary>
    Public Shared Function CC_IsGSEllipticalNoLegs(ByVal oWindow As Window) As Boolean

        Const sFUNCTION_NAME As String = "CC_IsGSEllipticalNoLegs:"

        If Not oWindow Is Nothing Then

            Dim oGlass As Glass = Nothing
            Dim oGlassSubWindow As Window = Nothing
            Dim oWindowList As WindowList = Nothing

            oWindowList = CSSharedFunctions.GetGlassSubAssemblies(oWindow)

            For Each eachSubWindow As Window In oWindowList

                If eachSubWindow.SubUnitName.Contains("Glass") Then

                    If eachSubWindow.glass.Count > 0 Then

                        For Each eachGlass As Glass In eachSubWindow.glass

                            Dim oHoleParentWindow As Window = eachSubWindow
                            While Not oHoleParentWindow.ParentWindow Is Nothing
                                oHoleParentWindow = oHoleParentWindow.ParentWindow
                            End While

                            Dim oADP As New GeneralShapeParametric
                            oADP = oWindow.LibraryObject.RunPKLibraryClassFunction(LIBRARY_TYPE.ParadigmPlus, _
                                                                                   "BillOfMaterials_Glass", _
                                                                                   "GenerateADPFromGlass", _
                                                                                   New Object() {eachGlass})

                            If oADP.Shape = ExtendedShapes.Unknown And Not eachGlass.GlassShape = WindowTypes.UserDraw Then
                                oADP.Shape = eachGlass.GlassShape
                            End If
                            Select Case oADP.Shape
                                Case ExtendedShapes.GSEllipse
                                    Return True
                                Case Else
                                    'Do Nothing
                            End Select

                        Next

                    End If

                End If

            Next

        End If

        Return False

    End Function

    ''' <summary>
    ''' Decides whether a unit counts as special radius. All the flags and option answers are
    ''' computed before any branch, so every helper predicate runs on each call. There are three
    ''' top-level branches. A non-vinyl segment or radius-head unit that is not a standard round top
    ''' goes through an ordered list of rules, where the first true rule returns. A standard round
    ''' top in a Push Out series returns True. So does a vinyl radius head that is neither a
    ''' standard vinyl segment head nor a standard round top.
    ''' </summary>
    Public Shared Function CC_IsSpecialRadius(ByVal oWindow As Window) As Boolean

        If Not oWindow Is Nothing Then

            ' Climbs the ParentWindow links to the outermost window, whose shape decides
            ' bIsSegment below even when oWindow is a child window.
            Dim oParentUnit As Window = oWindow
            While Not oParentUnit.ParentWindow Is Nothing
                oParentUnit = oParentUnit.ParentWindow
            End While

            ' The Unit answers for Model, Hinging and Nominal Size are read as strings and
            ' compared by exact text below, such as "Match Magnum Profile", "S", "Stat" and
            ' "Oversized". Any other spelling or casing fails those rules.
            Dim sSeriesName As String = GetQuestionCurrentBackEndValue(oWindow, "Unit", "Model", True, "")
            Dim sHinge As String = GetQuestionCurrentBackEndValue(oWindow, "Unit", "Hinging", True, "")
            Dim sUnitWindType As String = GetQuestionCurrentBackEndValue(oWindow, "Unit", "Nominal Size", False, "") 'Bug 13765 & 13908
            ' sWindType is the window's own SeriesName and is compared against "Classic Series".
            ' It is distinct from sSeriesName, which holds the Model answer.
            Dim sWindType As String = oWindow.SeriesName
            Dim bIsVinyl As Boolean = CC_IsVinyl(oWindow)
            Dim bIsHeadSegment As Boolean = CC_IsRadiusHead(oWindow)
            Dim bIsSummerSeg As Boolean = CC_IsDirectSet(oWindow)
            Dim bIsStandardRoundTop As Boolean = CC_IsStandardRoundTop(oWindow)
            Dim bIsFullCircleOval As Boolean = CC_IsFullCircleOval(oWindow)
            Dim bIsSegment As Boolean = False
            Dim bIsCasementAwningPicture As Boolean = CC_IsCasementAwningPicture(oWindow)
            Dim bIsCasementAwningTransom As Boolean = CC_IsCasementAwningTransom(oWindow)
            Dim bIsCasement As Boolean = CC_IsCasement(oWindow)
            Dim bisDoubleSingleHungStudio As Boolean = CC_IsDoubleSingleHungStudio(oWindow)
            Dim bIsInswingCasement As Boolean = CC_IsInswingCasement(oWindow)
            Dim bIsInswingFrenchCasement As Boolean = CC_IsInswingFrenchCasement(oWindow)
            Dim bIsHalfRound As Boolean = CC_IsHalfRound(oWindow)
            Dim bIsEllipse As Boolean = CC_IsEllipse(oWindow)
            Dim bIsEyebrow As Boolean = CC_IsEyebrow(oWindow)
            Dim bIsOval As Boolean = CC_IsOval(oWindow)
            Dim bIsGothic As Boolean = CC_IsGothic(oWindow)
            Dim bIsQuarterRound As Boolean = CC_IsQuarterRound(oWindow)
            Dim bIsOversized As Boolean = CC_IsOversized(oWindow)
            Dim bIsAllStat As Boolean = CC_IsAllStat(oWindow)
            Dim bIsStandardVinylSegHead As Boolean = CC_IsStandardVinylSegHead(oWindow)
            Dim bIsTiltTurn As Boolean = CC_IsTiltTurn(oWindow)
            Dim bIsStandardVinylSegHeadDoor As Boolean = CC_CsmtProfileDoorTransom(oWindow)
            Dim bIsLooseSash As Boolean = CC_IsLooseSash(oWindow)

            ' Segment status comes from mapping the outermost window's shape to its general shape,
            ' not from oWindow's own shape.
            bIsSegment = SharedLibrary.GetGeneralShape(oParentUnit.Shape) = GeneralShapeTypes.Segment

            ' Within this branch the first matching ElseIf returns True. If none match, control
            ' drops to the final Return False; it does not reach the outer ElseIf branches.
            If Not bIsVinyl And (bIsSegment Or bIsHeadSegment) And Not bIsStandardRoundTop Then
                'Return True for Special Radius: 
                If Not bIsStandardRoundTop And (bIsFullCircleOval Or bIsSummerSeg) Then
                    Return True
                ElseIf (sSeriesName = "Match Magnum Profile" Or sSeriesName = "Match Majesta Profile") And Not bIsStandardRoundTop And oWindow.ParentWindowset.Name.Contains("Transom") Then
                    Return True
                ElseIf (sSeriesName = "Match Magnum Profile" Or sSeriesName = "Match Majesta Profile") And Not bIsStandardRoundTop And bisDoubleSingleHungStudio And Not bIsHalfRound And Not bIsEyebrow Then
                    Return True
                ElseIf sSeriesName.Contains("Push Out") And bIsStandardRoundTop Then
                    Return True
                ElseIf oWindow.ParentWindowset.Name.Contains("Transom") And Not (bIsStandardVinylSegHeadDoor And bIsEllipse) And Not bIsStandardRoundTop And Not bIsCasementAwningTransom And Not bIsTiltTurn Then
                    Return True
                ElseIf (bIsCasementAwningPicture Or bIsCasementAwningTransom Or bIsStandardVinylSegHeadDoor) And (bIsHalfRound Or bIsEllipse) Then  'Bug 15519
                    Return True
                ElseIf (bIsCasementAwningPicture Or bIsCasementAwningTransom) And sUnitWindType = "Oversized" Then
                    Return True
                ElseIf sUnitWindType = "Oversized" And sHinge = "S" And Not bIsCasement Then
                    Return True
                ElseIf sUnitWindType = "Oversized" And sHinge = "S" And bIsGothic And bIsCasement Then
                    Return True
                ElseIf sWindType = "Classic Series" And bisDoubleSingleHungStudio Then
                    Return True
                ElseIf sWindType <> "Classic Series" And bisDoubleSingleHungStudio And bIsHalfRound And sSeriesName <> "Match Magnum Profile" Then
                    Return True
                ElseIf bisDoubleSingleHungStudio And sUnitWindType = "Oversized" And sSeriesName <> "Match Magnum Profile" And sSeriesName <> "Match Majesta Profile" Then
                    Return True
                ElseIf sWindType = "Classic Series" And sHinge = "S" And bIsCasement Then
                    Return True
                ElseIf (bIsInswingCasement Or bIsInswingFrenchCasement) And bIsAllStat Then
                    Return True
                ElseIf sWindType = "Classic Series" And (bIsCasementAwningPicture Or bIsCasementAwningTransom) And bIsEyebrow Then
                    Return True
                ElseIf sHinge <> "Stat" And bIsQuarterRound Then
                    Return True
                ElseIf bIsHeadSegment And bIsLooseSash And bIsCasement And sHinge = "S" And sUnitWindType = "Oversized" Then
                    Return True
                ElseIf bIsCasement And bIsLooseSash And (bIsHalfRound Or bIsEllipse) Then
                    Return True
                End If
            ElseIf bIsStandardRoundTop And sSeriesName.Contains("Push Out") Then
                Return True
            ElseIf bIsVinyl And bIsHeadSegment AndAlso Not bIsStandardVinylSegHead And Not bIsStandardRoundTop Then
                Return True
            End If

        End If

        Return False
        
    End Function

    ''' <summary>
    ''' Returns True for ten geometric shapes unless the window is a casement product with any CSAW
    ''' venting. Separately, a rectangular, direct-set swinging door transom also returns True. Both
    ''' shape lists are identical, so the casement branch only adds the venting exclusion.
    ''' </summary>
    Public Shared Function CC_IsSpecialGeoStat(ByVal oWindow As Window) As Boolean

        If Not oWindow Is Nothing Then

            Dim oParentUnit As Window = oWindow
            While Not oParentUnit.ParentWindow Is Nothing
                oParentUnit = oParentUnit.ParentWindow
            End While

            Dim bIsAnyCSAWVenting As Boolean = CC_IsAnyCSAWVenting(oWindow)
            Dim bIsDirectSet As Boolean = CC_IsDirectSet(oWindow)
            Dim bIsSwingingDoorTransom As Boolean = CC_IsSwingingDoorTransom(oWindow)
            Dim bIsCasementProduct As Boolean = CC_IsCasementProduct(oWindow)
            Dim bIsRectangle As Boolean = CC_IsRectangle(oWindow)
            If bIsCasementProduct Then

                ' A venting casement product skips the shape list entirely and can still return
                ' True only through the door-transom rule below. Example: a venting casement
                ' product of shape Trapezoid returns nothing here. Because CC_IsRectangle tests
                ' the same Shape, the rule below also fails, and the result is False.
                If bIsAnyCSAWVenting Then

                Else
                    Select Case oWindow.Shape
                        Case WindowTypes.Trapezoid
                            Return True
                        Case WindowTypes.Pentoid
                            Return True
                        Case WindowTypes.RightTriangle
                            Return True
                        Case WindowTypes.DoubleClippedCorner
                            Return True
                        Case WindowTypes.ClippedCorner
                            Return True
                        Case WindowTypes.Octagon
                            Return True
                        Case WindowTypes.IsoscelesTrapezoid
                            Return True
                        Case WindowTypes.TrapezoidSet
                            Return True
                        Case WindowTypes.GeoStat
                            Return True
                        Case WindowTypes.IsoscelesTriangle
                            Return True
                        Case Else
                            'Do Nothing
                    End Select
                End If

            Else

                Select Case oWindow.Shape
                    Case WindowTypes.Trapezoid
                        Return True
                    Case WindowTypes.Pentoid
                        Return True
                    Case WindowTypes.RightTriangle
                        Return True
                    Case WindowTypes.DoubleClippedCorner
                        Return True
                    Case WindowTypes.ClippedCorner
                        Return True
                    Case WindowTypes.Octagon
                        Return True
                    Case WindowTypes.IsoscelesTrapezoid
                        Return True
                    Case WindowTypes.TrapezoidSet
                        Return True
                    Case WindowTypes.GeoStat
                        Return True
                    Case WindowTypes.IsoscelesTriangle
                        Return True
                    Case Else
                        'Do Nothing
                End Select

            End If

            ' Only reached when no shape case returned. CC_IsRectangle reads the same
            ' oWindow.Shape, so this rule can only add rectangles.
            If bIsSwingingDoorTransom And bIsDirectSet And bIsRectangle Then
                Return True
            End If

        End If

        Return False

    End Function

    ''' <summary>
    ''' Works only when both Call Width and Call Height dimensions exist, have an answer and are
    ''' visible. Otherwise it returns False whatever the shape.
    ''' </summary>
    Public Shared Function CC_IsStandardRoundTop(ByVal oWindow As Window) As Boolean

        If Not oWindow Is Nothing Then

            Dim oWidthDimension As Dimension = oWindow.Dimensions("Call Width")
            Dim oHeightDimension As Dimension = oWindow.Dimensions("Call Height")

            If Not oWidthDimension Is Nothing AndAlso Not oWidthDimension.CurrentAnswer Is Nothing AndAlso oWidthDimension.Visible _
                AndAlso Not oHeightDimension Is Nothing AndAlso Not oHeightDimension.CurrentAnswer Is Nothing AndAlso oHeightDimension.Visible Then

                ' The answers are turned into text, so every test below is a substring check on
                ' that text.
                Dim oWidth As String = oWidthDimension.CurrentAnswer.ToString
                Dim oHeight As String = oHeightDimension.CurrentAnswer.ToString
                Dim bbIsCasementAwningPicture As Boolean = CC_IsCasementAwningPicture(oWindow)

                Select Case oWindow.Shape
                    ' Plain round shapes count as standard when neither answer contains "Custom"
                    ' and the window is not a casement/awning picture unit. Example: a HalfRound
                    ' whose width answer contains "Custom" returns False, whatever its height
                    ' says.
                    Case WindowTypes.HalfRound, WindowTypes.QuarterRound, WindowTypes.EyebrowNoLegs, WindowTypes.FullCircleOval, WindowTypes.EllipseNoLegs, WindowTypes.Ellipse, WindowTypes.Oval
                        If Not oWidth.Contains("Custom") And Not oHeight.Contains("Custom") And Not bbIsCasementAwningPicture Then
                            Return True
                        End If
                    Case WindowTypes.HalfRoundLegs, WindowTypes.QuarterRoundLegs
                        ' Legged half and quarter rounds ignore the width answer and the casement
                        ' check. Their height text only has to contain "Std".
                        If oHeight.Contains("Std") Then
                            Return True
                        End If
                    Case WindowTypes.Eyebrow
                        ' The doubled quote inside the literal is an escaped quote character, so
                        ' the height text must contain 17 1/2 followed by an inch mark.
                        If Not oWidth.Contains("Custom") And oHeight.Contains("17 1/2""") Then  'Following SQ804, 14356, 14281, kind of weird because results are opposite of what's expected, but makes sense to implement that way.
                            Return True
                        End If
                End Select
            End If

        End If

        ' Shapes not listed above, such as Gothic or the quarter eyebrows, always end here with
        ' False.
        Return False

    End Function

    ''' <summary>
    ''' Only the legged Eyebrow counts. QuarterEyebrow does not, even though it also has legs.
    ''' </summary>
    Public Shared Function CC_IsSegmentWithLegs(ByVal oWindow As Window) As Boolean

        If Not oWindow Is Nothing Then
            Select Case oWindow.Shape
                Case WindowTypes.Eyebrow
                    Return True
            End Select
        End If

        Return False

    End Function

    ''' <summary>
    ''' Only EyebrowNoLegs counts. QuarterEyebrowNoLegs is excluded.
    ''' </summary>
    Public Shared Function CC_IsSegmentNoLegs(ByVal oWindow As Window) As Boolean

        If Not oWindow Is Nothing Then
            Select Case oWindow.Shape
                Case WindowTypes.EyebrowNoLegs
                    Return True
            End Select
        End If

        Return False

    End Function

    ''' <summary>
    ''' True for FullCircleOval and also for Oval, so every window that passes CC_IsOval passes this
    ''' check too.
    ''' </summary>
    Public Shared Function CC_IsFullCircleOval(ByVal oWindow As Window) As Boolean

        Const sFUNCTION_NAME As String = "CC_IsFullCircleOval:"

        If Not oWindow Is Nothing Then

            Select Case oWindow.Shape
                Case WindowTypes.FullCircleOval, WindowTypes.Oval
                    Return True
            End Select

        End If

        Return False

    End Function

    ''' <summary>
    ''' Oval only. This is a strict subset of CC_IsFullCircleOval.
    ''' </summary>
    Public Shared Function CC_IsOval(ByVal oWindow As Window) As Boolean

        Const sFUNCTION_NAME As String = "CC_IsOval:"

        If Not oWindow Is Nothing Then

            Select Case oWindow.Shape
                Case WindowTypes.Oval
                    Return True
            End Select

        End If

        Return False

    End Function

    ''' <summary>
    ''' Octagon only. CC_IsSpecialGeoStat lists Octagon directly instead of calling this function.
    ''' </summary>
    Public Shared Function CC_IsOctagon(ByVal oWindow As Window) As Boolean

        Const sFUNCTION_NAME As String = "CC_IsOctagon:"

        If Not oWindow Is Nothing Then

            Select Case oWindow.Shape
                Case WindowTypes.Octagon
                    Return True
            End Select

        End If

        Return False

    End Function

    ''' <summary>
    ''' Covers half rounds with and without legs. The next two functions split this set by legs.
    ''' </summary>
    Public Shared Function CC_IsHalfRound(ByVal oWindow As Window) As Boolean

        Const sFUNCTION_NAME As String = "CC_IsHalfRound:"

        If Not oWindow Is Nothing Then

            Select Case oWindow.Shape
                Case WindowTypes.HalfRound, WindowTypes.HalfRoundLegs
                    Return True
            End Select

        End If

        Return False

    End Function

    ''' <summary>
    ''' True for HalfRoundLegs only.
    ''' </summary>
    Public Shared Function CC_IsHalfRoundLegs(ByVal oWindow As Window) As Boolean

        Const sFUNCTION_NAME As String = "CC_IsHalfRoundLegs:"

        If Not oWindow Is Nothing Then

            Select Case oWindow.Shape
                Case WindowTypes.HalfRoundLegs
                    Return True
            End Select

        End If

        Return False

    End Function

    ''' <summary>
    ''' True for HalfRound only, the form without legs.
    ''' </summary>
    Public Shared Function CC_IsHalfRoundNoLegs(ByVal oWindow As Window) As Boolean

        Const sFUNCTION_NAME As String = "CC_IsHalfRoundNoLegs:"

        If Not oWindow Is Nothing Then

            Select Case oWindow.Shape
                Case WindowTypes.HalfRound
                    Return True
            End Select

        End If

        Return False

    End Function

    ''' <summary>
    ''' Covers quarter rounds with and without legs. CC_IsSpecialRadius uses this combined form for
    ''' its hinge rule.
    ''' </summary>
    Public Shared Function CC_IsQuarterRound(ByVal oWindow As Window) As Boolean

        Const sFUNCTION_NAME As String = "CC_IsQuarterRound:"

        If Not oWindow Is Nothing Then

            Select Case oWindow.Shape
                Case WindowTypes.QuarterRound, WindowTypes.QuarterRoundLegs
                    Return True
            End Select

        End If

        Return False

    End Function

    ''' <summary>
    ''' True for QuarterRoundLegs only.
    ''' </summary>
    Public Shared Function CC_IsQuarterRoundLegs(ByVal oWindow As Window) As Boolean

        Const sFUNCTION_NAME As String = "CC_IsQuarterRoundLegs:"

        If Not oWindow Is Nothing Then

            Select Case oWindow.Shape
                Case WindowTypes.QuarterRoundLegs
                    Return True
            End Select

        End If

        Return False

    End Function

    ''' <summary>
    ''' True for QuarterRound only, the form without legs.
    ''' </summary>
    Public Shared Function CC_IsQuarterRoundNoLegs(ByVal oWindow As Window) As Boolean

        Const sFUNCTION_NAME As String = "CC_IsQuarterRoundNoLegs:"

        If Not oWindow Is Nothing Then

            Select Case oWindow.Shape
                Case WindowTypes.QuarterRound
                    Return True
            End Select

        End If

        Return False

    End Function

    ''' <summary>
    ''' Covers full and quarter eyebrows, each with and without legs, so all three quarter-eyebrow
    ''' checks below are subsets of this one.
    ''' </summary>
    Public Shared Function CC_IsEyebrow(ByVal oWindow As Window) As Boolean

        Const sFUNCTION_NAME As String = "CC_IsEyebrow:"

        If Not oWindow Is Nothing Then

            Select Case oWindow.Shape
                Case WindowTypes.Eyebrow, WindowTypes.EyebrowNoLegs, WindowTypes.QuarterEyebrow, WindowTypes.QuarterEyebrowNoLegs
                    Return True
            End Select

        End If

        Return False

    End Function

    ''' <summary>
    ''' Covers quarter eyebrows with and without legs.
    ''' </summary>
    Public Shared Function CC_IsQuarterEyebrow(ByVal oWindow As Window) As Boolean

        Const sFUNCTION_NAME As String = "CC_IsQuarterEyebrow:"

        If Not oWindow Is Nothing Then

            Select Case oWindow.Shape
                Case WindowTypes.QuarterEyebrow, WindowTypes.QuarterEyebrowNoLegs
                    Return True
            End Select

        End If

        Return False

    End Function

    ''' <summary>
    ''' True for QuarterEyebrow, the legged member, only.
    ''' </summary>
    Public Shared Function CC_IsQuarterEyebrowLegs(ByVal oWindow As Window) As Boolean

        Const sFUNCTION_NAME As String = "CC_IsQuarterEyebrowLegs:"

        If Not oWindow Is Nothing Then

            Select Case oWindow.Shape
                Case WindowTypes.QuarterEyebrow
                    Return True
            End Select

        End If

        Return False

    End Function

    ''' <summary>
    ''' True for QuarterEyebrowNoLegs only.
    ''' </summary>
    Public Shared Function CC_IsQuarterEyebrowNoLegs(ByVal oWindow As Window) As Boolean

        Const sFUNCTION_NAME As String = "CC_IsQuarterEyebrowNoLegs:"

        If Not oWindow Is Nothing Then

            Select Case oWindow.Shape
                Case WindowTypes.QuarterEyebrowNoLegs
                    Return True
            End Select

        End If

        Return False

    End Function

    ''' <summary>
    ''' Gothic with or without legs.
    ''' </summary>
    Public Shared Function CC_IsGothic(ByVal oWindow As Window) As Boolean

        Const sFUNCTION_NAME As String = "CC_IsGothic:"

        If Not oWindow Is Nothing Then

            Select Case oWindow.Shape
                Case WindowTypes.Gothic, WindowTypes.GothicNoLegs
                    Return True
            End Select

        End If

        Return False

    End Function

    ''' <summary>
    ''' Ellipse with or without legs. CC_IsSpecialRadius pairs this with the half-round check in
    ''' several rules.
    ''' </summary>
    Public Shared Function CC_IsEllipse(ByVal oWindow As Window) As Boolean

        Const sFUNCTION_NAME As String = "CC_IsEllipse:"

        If Not oWindow Is Nothing Then

            Select Case oWindow.Shape
                Case WindowTypes.Ellipse, WindowTypes.EllipseNoLegs
                    Return True
            End Select

        End If

        Return False

    End Function

    ''' <summary>
    ''' Trapezoid only. IsoscelesTrapezoid and TrapezoidSet are separate members and do not match.
    ''' </summary>
    Public Shared Function CC_IsTrapezoid(ByVal oWindow As Window) As Boolean

        Const sFUNCTION_NAME As String = "CC_IsTrapezoid:"

        If Not oWindow Is Nothing Then

            Select Case oWindow.Shape
                Case WindowTypes.Trapezoid
                    Return True
            End Select

        End If

        Return False

    End Function

    ''' <summary>
    ''' RightTriangle only. IsoscelesTriangle is a separate member.
    ''' </summary>
    Public Shared Function CC_IsRightTriangle(ByVal oWindow As Window) As Boolean

        Const sFUNCTION_NAME As String = "CC_IsRightTriangle:"

        If Not oWindow Is Nothing Then

            Select Case oWindow.Shape
                Case WindowTypes.RightTriangle
                    Return True
            End Select

        End If

        Return False

    End Function

    ''' <summary>
    ''' IsoscelesTriangle only.
    ''' </summary>
    Public Shared Function CC_IsIsoscelesTriangle(ByVal oWindow As Window) As Boolean

        Const sFUNCTION_NAME As String = "CC_IsIsoscelesTriangle:"

        If Not oWindow Is Nothing Then

            Select Case oWindow.Shape
                Case WindowTypes.IsoscelesTriangle
                    Return True
            End Select

        End If

        Return False

    End Function

    ''' <summary>
    ''' ClippedCorner only. DoubleClippedCorner does not match.
    ''' </summary>
    Public Shared Function CC_IsClippedCorner(ByVal oWindow As Window) As Boolean

        Const sFUNCTION_NAME As String = "CC_IsClippedCorner:"

        If Not oWindow Is Nothing Then

            Select Case oWindow.Shape
                Case WindowTypes.ClippedCorner
                    Return True
            End Select

        End If

        Return False

    End Function

    ''' <summary>
    ''' DoubleClippedCorner only.
    ''' </summary>
    Public Shared Function CC_IsDoubleClippedCorner(ByVal oWindow As Window) As Boolean

        Const sFUNCTION_NAME As String = "CC_IsDoubleClippedCorner:"

        If Not oWindow Is Nothing Then

            Select Case oWindow.Shape
                Case WindowTypes.DoubleClippedCorner
                    Return True
            End Select

        End If

        Return False

    End Function

    ''' <summary>
    ''' Pentoid only.
    ''' </summary>
    Public Shared Function CC_IsPentoid(ByVal oWindow As Window) As Boolean

        Const sFUNCTION_NAME As String = "CC_IsPentoid:"

        If Not oWindow Is Nothing Then

            Select Case oWindow.Shape
                Case WindowTypes.Pentoid
                    Return True
            End Select

        End If

        Return False

    End Function

    ''' <summary>
    ''' Rectangle only. CC_IsSpecialGeoStat relies on it for its door-transom rule.
    ''' </summary>
    Public Shared Function CC_IsRectangle(ByVal oWindow As Window) As Boolean

        Const sFUNCTION_NAME As String = "CC_IsRectangle:"

        If Not oWindow Is Nothing Then

            Select Case oWindow.Shape
                Case WindowTypes.Rectangle
                    Return True
            End Select

        End If

        Return False

    End Function

#End Region


End Class
