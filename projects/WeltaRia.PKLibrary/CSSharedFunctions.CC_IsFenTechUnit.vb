' Decides, for one window, which build and pricing paths apply: whether it counts as a FenTech
' unit, and whether new glass, XD panel or frame, casement base, interior prefinish pricing, the
' preserve option, a vinyl drip cap or the oversized double-hung flag apply. Most functions first
' climb ParentWindow links to the root unit and read its answers through
' GetQuestionCurrentBackEndValue and other CC_ checks. CC_IsFenTechUnit is the core: it scores the
' units of the root's sub mull group against shape, size, series, casing and unit-type rules.
' CC_RunFentechBOM and CC_IsPreserveAvailable both depend on that verdict. CC_IsPreserveAvailable
' also calls CC_RunQASizedBasedFiltering, so glass-size limits apply only once every glass and sub
' unit has positive dimensions.
Option Strict Off
Imports System.Math
Imports Microsoft.VisualBasic
Imports System
Imports WeltaRia
Imports ZALDETIA.VisualBasic6CommonFunctions
Imports ZALDETIA.PriceBookClass
Imports ZALDETIA.DimFunctionsClass
Imports ZALDETIA.QuestionFunctionsClass
Imports ZALDETIA.DebugFunctions
Imports ZALDETIA.ArrayLibrary
Imports System.Text.RegularExpressions

Partial Public Class CSSharedFunctions
    Inherits VSAPKLibrary

#Region " Component Decision Tree Checks "
    ''' <summary>
    ''' Returns True when the unit, or the root unit in place of a glass sub unit, meets an
    ''' inclusion rule while the units of the root's sub mull group are scored. A null window, a
    ''' non-vinyl window, a missing ParentCommon or a missing mull group all give False.
    ''' </summary>
    Public Shared Function CC_IsFenTechUnit(ByVal oWindow As Window) As Boolean
        If Not oWindow Is Nothing Then
            ' The mull group lookup and the glass redirect below both use this top-level window,
            ' never the window passed in.
            Dim vParent As Window = oWindow
            '16778: Dependent unit part of DGR for Special fentech.
            Do While Not vParent.ParentWindow Is Nothing
                vParent = vParent.ParentWindow
            Loop
            'Make sure that the unit is Vinyl
            If Not CC_IsVinyl(oWindow) Then Return False

            ' A glass sub unit is replaced by the root before the remaining checks, so its result
            ' is the root's result; the vinyl test above has already run on the sub unit itself.
            If oWindow.SubUnitName.Contains("Glass") Then
                'Glass sub units are checked through the original unit, which holds all the dependent units.
                oWindow = vParent

            End If

            Dim bInclude As Boolean = False

            If oWindow.ParentCommon Is Nothing Then Return False

            ' These values carry results across loop passes. bProdMullsExist and
            ' strFentechSingleWindowProductName record the last mulled radius-head or geometric
            ' unit that qualified. bExcludeBoom marks that oWindow itself was scored and failed
            ' without being radius-head or geometric. All three are read after the loop.
            Dim bProdMullsExist As Boolean = False
            Dim strFentechSingleWindowProductName As String = ""
            Dim bExcludeBoom As Boolean = False

            Dim vWindow As ParadigmPlus.AWindow
            ' When no group is found, the Else branch at the end returns bInclude, which is still
            ' False.
            Dim oSMG As MullHelpers.SubMullGroup = MullHelpers.GetSMGFromWindow(vParent)

            If Not oSMG Is Nothing Then
                'loop all the units of the mull group
                For Each vWindow In oSMG.WIDs
                    ' When the root is in either of these series, only the root itself is scored
                    ' and its other mulled units are skipped.
                    If ((vParent.SeriesName.Contains("Forgent") Or vParent.SeriesName.Contains("Teutonic")) AndAlso vParent IsNot vWindow) Then
                        Continue For
                    End If

                    ' bInclude is reset for each unit, so after the loop it holds the verdict of
                    ' the last unit scored, unless an early Return fired.
                    bInclude = False

                    Dim bIsLatitude As Boolean = False
                    Dim bIsWindquest As Boolean = False
                    Dim bIsForgent As Boolean = False
                    Dim bIsTeutonic As Boolean = False

                    If vWindow.ParentWindowset.Name.Contains("Latitude") Then bIsLatitude = True
                    If vWindow.ParentWindowset.Name.Contains("Windquest") Then bIsWindquest = True

                    If vWindow.SeriesName.Contains("Forgent") Then bIsForgent = True
                    If vWindow.SeriesName.Contains("Teutonic") Then bIsTeutonic = True

                    Dim bCasementAwningTransom As Boolean = CC_IsCasementAwningTransom(vWindow)
                    Dim bCasementAwningPicture As Boolean = CC_IsCasementAwningPicture(vWindow)
                    Dim bCasement As Boolean = CC_IsCasement(vWindow)
                    Dim bAwning As Boolean = CC_IsAwning(vWindow)
                    Dim bDoubleHungTransom As Boolean = CC_IsDoubleHungTransom(vWindow)
                    Dim bSingleHungTransom As Boolean = CC_IsSingleHungTransom(vWindow)
                    Dim bSingleHung As Boolean = CC_IsSingleHung(vWindow)
                    Dim bExteriorDoor As Boolean = CC_IsExteriorDoor(vWindow)
                    Dim bSlidingDoorTransom As Boolean = CC_IsSlidingDoorTransom(vWindow)
                    Dim bDoubleHungStudio As Boolean = CC_IsDoubleHungStudio(vWindow)
                    Dim bSingleHungStudio As Boolean = CC_IsSingleHungStudio(vWindow)
                    Dim bIsRadiusHead As Boolean = CC_IsRadiusHead(vWindow)
                    Dim bIsGeometric As Boolean = CC_IsGeometric(vWindow)
                    Dim bIsRectangle As Boolean = CC_IsRectangle(vWindow)
                    Dim strExtCasing As String = GetQuestionCurrentBackEndValue(vWindow.ParentWrapping, "Casing-Jambs-Trim", "Exterior Casing/Accessories", True, "")
                    Dim strIntCasing As String = GetQuestionCurrentBackEndValue(vWindow.ParentWrapping, "Casing-Jambs-Trim", "Interior Casing/Accessories", True, "")
                    Dim sngRO_Width As Single = CustomValue("GetRoughOpeningWidth", vWindow.ParentCommon, vWindow)
                    Dim sngRO_Height As Single = CustomValue("GetRoughOpeningHeight", vWindow.ParentCommon, vWindow)
                    Dim strUnitTypeQ As String = GetQuestionCurrentBackEndValue(vWindow, "Unit", "Unit Type", True, "")
                    Dim strHingingQ As String = GetQuestionCurrentBackEndValue(vWindow, "Unit", "Hinging", True, "")
                    Dim strModealsQ As String = GetQuestionCurrentBackEndValue(vWindow, "Unit", "Model", True, "")
                    ' Takes the series from oWindow but the model from each scored unit; VB And
                    ' evaluates both sides.
                    Dim bIsWindquestNarrowProfile As Boolean = oWindow.SeriesName = "Windquest Series" And strModealsQ.EndsWith("Narrow Profile")

                    ' For field-service units the replacement item answer is used as the unit type
                    ' in the later Sash Only, Glass Only, Complete Unit, Frame Only and Mull Kit
                    ' checks.
                    If CC_IsFieldService(vWindow) Then strUnitTypeQ = GetQuestionCurrentBackEndValue(vWindow, "Unit", "Replacement Item", True, "")

                    ' A casement hinged "S" is treated as a casement-awning transom by every later
                    ' rule.
                    If bCasement = True And strHingingQ = "S" Then
                        bCasementAwningTransom = True
                        bCasement = False
                    End If

                    'NCMVINRDPLUS-484
                    Dim bIsFDBOShape As Boolean = False, bIsXOXShape As Boolean = False, bIsFDBORtShape As Boolean = False, bIsHHBOOShape As Boolean = False, bIsDFDBOShape As Boolean = False, bIsOXOShape As Boolean = False, bIsDFDBOLtShape As Boolean = False, bIsOOHHBShape As Boolean = False
                    ' Each unit gets at most one shape flag, set by the first branch that matches.
                    If vWindow.Shape = WindowTypes.Equal_Leg_Trapezoid_Left Then
                        bIsXOXShape = True
                    ElseIf vWindow.Shape = WindowTypes.Isoceles_Left_Trapezoid Then
                        bIsOXOShape = True
                    ElseIf vWindow.Shape = WindowTypes.QuadSideAngleHeadLeft Or vWindow.Shape = WindowTypes.EliptIsocel_Triangle_Right_Side And (CommonConstants.SinglesAreEqual(CSng(vWindow.Width / 2.0F - 0.25), vWindow.Height) Or CommonConstants.SinglesAreEqual(vWindow.Width / 2.0F, vWindow.Height)) Then
                        bIsFDBOShape = True
                    ElseIf vWindow.Shape = WindowTypes.EliptIsocel_Triangle_Right_Side Then
                        bIsDFDBOShape = True
                    ElseIf vWindow.Shape = WindowTypes.RectLeft_Isoceles_Triangle_CutCorner Then
                        bIsHHBOOShape = True
                    ElseIf vWindow.Shape = WindowTypes.RectLeft_Isoceles_Triangle Then
                        bIsOOHHBShape = True
                    ElseIf vWindow.Shape = WindowTypes.QuadSideAngleHeadRt Then
                        bIsFDBORtShape = True
                    ElseIf vWindow.Shape = WindowTypes.EliptIsocel_Triangle_Left_Side Then
                        bIsDFDBOLtShape = True
                    End If

                    ' Radius-head units qualify on either casing question alone: one of the listed
                    ' exterior casings, or one of the listed interior casings.
                    If bIsRadiusHead = True And (strExtCasing = "3 1/2"" Brickmould" Or strExtCasing = "Custom" Or strExtCasing = "Frame Expander" Or strExtCasing = "3 1/2"" Flat Casing") Then
                        bInclude = True
                    End If
                    If bIsRadiusHead = True And (strIntCasing = "Drywall Receptor" Or strIntCasing = "Frame Expander" Or strIntCasing = "Custom") Then
                        bInclude = True
                    End If
                    If bIsWindquest And (bIsGeometric Or bIsRadiusHead) Then
                        bInclude = True
                    End If
                    If (bIsForgent Or bIsTeutonic) And (bIsGeometric Or bIsRadiusHead) Then
                        bInclude = True
                    End If
                    If bExteriorDoor And oWindow.SeriesName = "Latitude Series" Then
                        bInclude = True
                    End If
                    If oWindow.SeriesName = "Latitude Series" And (bIsGeometric Or bIsRadiusHead) Then
                        bInclude = True
                    End If

                    ' Parsed as ((XOX or HHBOO) and not single hung) or circle or hexagon, so
                    ' circles and hexagons qualify for any operating type.
                    If (bIsXOXShape Or bIsHHBOOShape) And Not bSingleHung Or vWindow.Shape = WindowTypes.Circle Or vWindow.Shape = WindowTypes.Hexagon Then
                        bInclude = True
                    End If
                    If vWindow.Shape = WindowTypes.Octagon Or vWindow.Shape = WindowTypes.Heptagon Or bIsDFDBOShape Or vWindow.Shape = WindowTypes.Pentagon Or vWindow.Shape = WindowTypes.Hexagon_4_Arc Or bIsDFDBOLtShape Then
                        bInclude = True
                    End If
                    'DGR:29681
                    If bSlidingDoorTransom And bIsRadiusHead Then
                        bInclude = True
                    End If
                    ' Only the hinging answer changes inside this inner loop. The rule therefore
                    ' holds when the scored unit is a radius-head casement in an OXO or OOHHB
                    ' shape under that windowset, and any unit in the windowset is hinged L or R.
                    For Each dunit As ParadigmPlus.AWindow In vWindow.ParentWindowset.Windows
                        Dim strUnitHinging As String = GetQuestionCurrentBackEndValue(dunit, "Unit", "Hinging", True, "")
                        'DGR:30312
                        If bIsLatitude And bCasement And bIsRadiusHead And (strUnitHinging = "L" Or strUnitHinging = "R") And (bIsOOHHBShape Or bIsOXOShape) Then
                            bInclude = True
                            Exit For
                        End If
                    Next

                    ' For a double-hung transom or studio in the left FDBO shape, a rough opening
                    ' of 40 by 30 qualifies because 40 < 42. The right-hand shape uses 21 for both
                    ' sides, and the single-hung variants use 36/18 and 18/18. Casement-awning
                    ' transoms and pictures in either shape qualify at any size.
                    If bIsFDBOShape Or bIsFDBORtShape Then
                        If bDoubleHungTransom Or bDoubleHungStudio Then
                            If bIsFDBOShape And (sngRO_Width < 42 Or sngRO_Height < 21) Then
                                bInclude = True
                            ElseIf bIsFDBORtShape And (sngRO_Width < 21 Or sngRO_Height < 21) Then
                                bInclude = True
                            End If
                        ElseIf bSingleHungTransom Or bSingleHungStudio Then
                            If bIsFDBOShape And (sngRO_Width < 36 Or sngRO_Height < 18) Then
                                bInclude = True
                            ElseIf bIsFDBORtShape And (sngRO_Width < 18 Or sngRO_Height < 18) Then
                                bInclude = True
                            End If
                        ElseIf bCasementAwningTransom Or bCasementAwningPicture Then
                            bInclude = True
                        End If
                    End If

                    ' Parsed as ((OXO or OOHHB) and not single hung) or geometric. A missing
                    ' "Frame Short Side" skips the whole rule, including the rough-opening limits.
                    ' The short side counts only when it is positive, so a 0 value never qualifies
                    ' through it.
                    If (bIsOXOShape Or bIsOOHHBShape) And Not bSingleHung Or bIsGeometric Then
                        Dim oShortSide As ParadigmPlus.Dimension = vWindow.Dimensions("Frame Short Side")
                        If oShortSide IsNot Nothing Then
                            Dim sngShortSide As Single = oShortSide.Value
                            If sngShortSide < 7.5 And sngShortSide > 0 Or sngRO_Width < 20 Or sngRO_Height < 12 Then
                                bInclude = True
                            End If
                        End If
                    End If

                    ' Radius limits differ by operating type: under 23.75 for casement-awning
                    ' pictures and transoms, and under 17.75 for the hung types. A missing "Frame
                    ' Radius" skips the rule.
                    If bIsOXOShape Or bIsOOHHBShape Then
                        If Not vWindow.Dimensions("Frame Radius") Is Nothing Then
                            If bCasementAwningPicture Or bCasementAwningTransom Then
                                If vWindow.Dimensions("Frame Radius").Value < 23.75 Then
                                    bInclude = True
                                End If
                            Else
                                If bSingleHungTransom Or bSingleHungStudio Or bDoubleHungStudio Or bDoubleHungTransom Or bSingleHung Then
                                    If vWindow.Dimensions("Frame Radius").Value < 17.75 Then
                                        bInclude = True
                                    End If
                                End If
                            End If
                        End If
                    ElseIf bIsXOXShape And bSingleHung Then
                        If Not vWindow.Dimensions("Frame Radius") Is Nothing Then
                            If vWindow.Dimensions("Frame Radius").Value < 17.75 Then
                                bInclude = True
                            End If
                        End If
                    End If

                    ' This compares the unit's own width, not its rough opening.
                    If bSingleHung And Not bIsRectangle Then
                        If vWindow.Width < 19.5 Then
                            bInclude = True
                        End If
                    End If
                    'NCMVINRDPLUS-484
                    If bIsOXOShape Or bIsOOHHBShape Or bIsFDBOShape Or bIsFDBORtShape Then
                        ' Only these four radius shapes are tested against an arc length over 110.
                        Dim dRadiusArcLength As Single = CustomValue("GetRadiusArcLength", vWindow.ParentCommon, vWindow)
                        If dRadiusArcLength > 110 And dRadiusArcLength > 0 Then
                            bInclude = True
                        End If
                    End If
                    If bIsGeometric Then
                        Dim dAngleA As Single = CustomValue("GetGeometricAngleA", vWindow.ParentCommon, vWindow)
                        Dim dAngleB As Single = CustomValue("GetGeometricAngleB", vWindow.ParentCommon, vWindow)
                        ' Each angle counts only when it is positive and below 33. Angles of 0 and
                        ' 40 do not qualify; angles of 30 and 40 do.
                        If dAngleA < 33 And dAngleA > 0 Or dAngleB < 33 And dAngleB > 0 Then
                            bInclude = True
                        End If
                    End If

                    ' Once a radius-head or geometric unit in a group with mulls qualifies, its
                    ' product name is kept for the match after the loop. If that unit is oWindow,
                    ' the function returns True at once. This runs before the narrow-profile and
                    ' unit-type rules below, so those rules cannot undo it.
                    If oSMG.Mulls.Count > 0 And (bIsRadiusHead Or bIsGeometric) Then
                        If bInclude Then
                            bProdMullsExist = True
                            strFentechSingleWindowProductName = CustomString("ReturnWindowProductName", Nothing, vWindow)
                            If oWindow Is vWindow Then
                                Return True
                            End If
                        End If
                    End If

                    ' Applies only when the scored unit is oWindow. Failing while neither
                    ' radius-head nor geometric sets bExcludeBoom. Qualifying while neither, in a
                    ' group with mulls, returns True at once.
                    If Not bInclude And oWindow Is vWindow And Not (bIsRadiusHead Or bIsGeometric) Then
                        bExcludeBoom = True
                    ElseIf oSMG.Mulls.Count > 0 And Not bIsRadiusHead And Not bIsGeometric And oWindow Is vWindow Then
                        If bInclude Then
                            Return True
                        End If

                    End If

                    ' Narrow-profile radius heads always qualify. Geometric units qualify too,
                    ' except a large horizontal rectangle with both sides at least 24. That size
                    ' test reads oWindow, not the scored unit.
                    If bIsWindquestNarrowProfile Then
                        If bIsRadiusHead Then
                            bInclude = True
                        ElseIf bIsGeometric Then
                            'Big box is not handled by fentech
                            If CType(oWindow.Shape, WindowTypes) = WindowTypes.Horizontal_Large_Rectangle Then
                                If oWindow.Width < 24 Or oWindow.Height < 24 Then
                                    bInclude = True
                                End If
                            Else
                                bInclude = True
                            End If
                        End If
                    End If

                    ' These exclusions run after every inclusion rule above, so Glass Only units,
                    ' and non-rectangular single-hung sash-only units, end this pass excluded.
                    If bSingleHung And Not bIsRectangle AndAlso strUnitTypeQ = "Sash Only" Then
                        bInclude = False
                    End If
                    If strUnitTypeQ = "Glass Only" Then
                        bInclude = False
                    End If

                    ' These sliding-door checks take oWindow, so they give the same answer on
                    ' every pass. For complete units, frame-only units and mull kits they can set
                    ' bInclude back to True after the exclusions above.
                    Dim bIsFSCSlidingDoor As Boolean = CC_IsFSCSlidingDoor(oWindow)
                    Dim bIsFSCSlidingDoorTransom As Boolean = CC_IsFSCSlidingDoorTransom(oWindow)
                    If strUnitTypeQ = "Complete Unit" Or strUnitTypeQ = "Frame Only" Or strUnitTypeQ = "Mull Kit" Then
                        If (bIsFSCSlidingDoor AndAlso strHingingQ = "SDLT") Or bIsFSCSlidingDoorTransom Then
                            bInclude = True
                        End If
                    End If

                    Dim bIsTeutonicSlidingDoorSidelite As Boolean = CC_IsTeutonicSlidingDoorSidelite(oWindow)
                    Dim bIsTeutonicSlidingDoorTransom As Boolean = CC_IsTeutonicSlidingDoorTransom(oWindow)
                    If (strUnitTypeQ = "Complete Unit" Or strUnitTypeQ = "Frame Only" Or strUnitTypeQ = "Mull Kit") AndAlso (bIsTeutonicSlidingDoorSidelite Or bIsTeutonicSlidingDoorTransom) Then
                        bInclude = True
                    End If
                Next

                ' The unit is included when it is itself radius-head or geometric, some mulled
                ' radius-head or geometric unit qualified, and the unit either shares that unit's
                ' product name or has a name containing "Casement" while the recorded name is
                ' exactly "Casement". Otherwise, an oWindow that failed on its own is excluded
                ' when such a unit exists. Failing both, the last pass's bInclude stands.
                Dim strUnitProductName As String = CustomString("ReturnWindowProductName", Nothing, oWindow)
                Dim bUnitIsRadiusHead As Boolean = CC_IsRadiusHead(oWindow)
                Dim bUnitIsGeometric As Boolean = CC_IsGeometric(oWindow)
                If (strUnitProductName = strFentechSingleWindowProductName Or strUnitProductName.Contains("Casement") And strFentechSingleWindowProductName = "Casement") And bProdMullsExist And (bUnitIsRadiusHead Or bUnitIsGeometric) Then
                    bInclude = True
                ElseIf bExcludeBoom And bProdMullsExist Then
                    bInclude = False
                End If

                If bInclude = False Then
                    Return False
                Else
                    Return True
                End If
            Else
                Return bInclude
            End If
        End If

        Return False
    End Function
    ''' <summary>
    ''' Scores the root unit, so every window in one tree gets the same answer. A null window
    ''' returns Nothing, which the Boolean return converts to False.
    ''' </summary>
    Public Shared Function CC_RunFentechBOM(ByVal oWindow As Window) As Boolean
        If Not oWindow Is Nothing Then
            Dim vParent As Window = oWindow
            '16778: Dependent unit part of DGR for Special fentech.
            Dim bIncludeMulls As Boolean = False
            Do While Not vParent.ParentWindow Is Nothing
                vParent = vParent.ParentWindow
            Loop
            Dim bInclude As Boolean
            bInclude = CC_IsFenTechUnit(vParent)
            If bInclude Then
                bIncludeMulls = True
            End If
            Return bIncludeMulls
        Else
            Return Nothing
        End If

    End Function

    ''' <summary>
    ''' Starts at True. Only a vinyl root whose effective unit type is anything other than "Glass
    ''' Only" turns it to False, so non-vinyl roots always return True.
    ''' </summary>
    Public Shared Function CC_RunNewGlass(ByVal oWindow As Window) As Boolean
        If Not oWindow Is Nothing Then
            Dim vParent As Window = oWindow
            '16778: Dependent unit part of DGR for Special fentech.
            Dim bInclude As Boolean = True
            Do While Not vParent.ParentWindow Is Nothing
                vParent = vParent.ParentWindow
            Loop
            'Make sure that the unit is Vinyl
            Dim bIsVinyl As Boolean = CC_IsVinyl(vParent)
            'NCMBTNRDPLUS-7617
            Dim bIsFieldService As Boolean = CC_IsFieldService(vParent)
            Dim strFieldServiceUnitType As String = GetQuestionCurrentBackEndValue(vParent, "Unit", "Unit Type", True, "")
            Dim strFieldReplacementItem As String = GetQuestionCurrentBackEndValue(vParent, "Unit", "Replacement Item", True, "")
            Dim strUnitType As String

            strUnitType = strFieldServiceUnitType
            ' Field-service units are judged by their replacement item instead of their unit type.
            If bIsFieldService Then strUnitType = strFieldReplacementItem

            If bIsVinyl AndAlso strUnitType <> "Glass Only" Then bInclude = False
            Return bInclude
        Else
            Return Nothing
        End If
    End Function

    Public Shared Function CC_RunNewScreen(ByVal oWindow As Window) As Boolean
        If Not oWindow Is Nothing Then
            If Not CC_IsVinyl(oWindow) Then Return False
        End If

        Return Nothing
    End Function

    Public Shared Function CC_RunNewXDPanel(ByVal oWindow As Window) As Boolean
        ' AndAlso skips the series checks for a null window. VistaLuxe units count only when they
        ' are not swinging-door transoms.
        If Not oWindow Is Nothing AndAlso (CC_IsHeritage(oWindow) Or CC_IsClassic(oWindow) Or CC_IsUltra(oWindow) Or (CC_IsVistaLuxe(oWindow) And Not CC_IsSwingingDoorTransom(oWindow))) Then
            Dim strISOver As String = GetQuestionCurrentBackEndValue(oWindow, "Unit", "Model", True, "")
            Dim strSashMaterial As String = GetQuestionCurrentBackEndValue(oWindow, "Unit", "Sash Material", True, "")

            ' Both conditions must hold: a Craftsman model or fiberglass sash is enough to return
            ' False.
            If strISOver <> "Craftsman" And strSashMaterial <> "Fiberglass" Then Return True
        End If
        Return False
    End Function

    Public Shared Function CC_RunNewXDFrame(ByVal oWindow As Window) As Boolean
        ' Uses the same series gate as CC_RunNewXDPanel, but only the sash material decides the
        ' result.
        If Not oWindow Is Nothing AndAlso (CC_IsHeritage(oWindow) Or CC_IsClassic(oWindow) Or CC_IsUltra(oWindow) Or (CC_IsVistaLuxe(oWindow) And Not CC_IsSwingingDoorTransom(oWindow))) Then
            Dim strSashMaterial As String = GetQuestionCurrentBackEndValue(oWindow, "Unit", "Sash Material", True, "")

            If strSashMaterial <> "Fiberglass" Then Return True
        End If
        Return False
    End Function

    Public Shared Function CC_RunNewCSBase(ByVal oWindow As Window) As Boolean
        ' And binds tighter than Or, so a VistaLuxe direct-set unit must also be rectangular,
        ' while the casement, awning and casement-awning checks need no shape test.
        If Not oWindow Is Nothing AndAlso (CC_IsHeritage(oWindow) Or CC_IsClassic(oWindow) Or CC_IsUltra(oWindow) Or CC_IsVistaLuxe(oWindow)) _
            AndAlso (CC_IsCasement(oWindow) Or CC_IsAwning(oWindow) Or CC_IsCasementAwningPicture(oWindow) Or CC_IsCasementAwningTransom(oWindow) Or CC_IsVistaLuxeDirectSet(oWindow) And CC_IsRectangle(oWindow)) Then
            ' Any model answer containing "XL" drops through to Return Nothing, which converts to
            ' False.
            Dim strModel As String = GetQuestionCurrentBackEndValue(oWindow, "Unit", "Model", True, "")
            'NCMBTNRDPLUS-6046  XL window will never go to fentech
            If Not strModel.Contains("XL") Then
                Return True
            End If
        End If
        Return Nothing
    End Function

    Public Shared Function CC_RunNewCSBaseWithOldMethod(ByVal oWindow As Window) As Boolean
        ' Matches Ultra or VistaLuxe units that are neither direct-set nor VistaLuxe direct-set.
        If Not oWindow Is Nothing AndAlso (CC_IsUltra(oWindow) Or CC_IsVistaLuxe(oWindow)) AndAlso (Not CC_IsDirectSet(oWindow) And Not CC_IsVistaLuxeDirectSet(oWindow)) Then
            Return False
        End If
    End Function
    Public Shared Function CC_RunNewInteriorPrefinishPrice(ByVal oWindow As Window) As Boolean
        If Not oWindow Is Nothing Then
            ' True only when the window's price book ID is anything other than 7 and the window is
            ' not vinyl.
            If GetPriceBookID(oWindow.LibraryObject) <> 7 AndAlso Not CC_IsVinyl(oWindow) Then
                Return True
            Else
                Return False
            End If
        Else
            Return Nothing
        End If
    End Function


    ''' <summary>
    ''' Delegates to IsManawaUnitWithDrapCap with the root window, so sub units get the root's
    ''' answer.
    ''' </summary>
    Public Shared Function CC_IsVinylDripCapNeeded(ByVal oWindow As ParadigmPlus.Window) As Boolean
        Dim nHeight As Single
        If Not oWindow Is Nothing Then
            'Walk up the chain to get the root level window.
            Dim oRootWindow As ParadigmPlus.Window = oWindow
            Do While Not oRootWindow.ParentWindow Is Nothing
                oRootWindow = oRootWindow.ParentWindow
            Loop
            ' nHeight is passed in, but its value is not read afterwards in this function.
            Return IsManawaUnitWithDrapCap(oRootWindow, nHeight)
        Else
            Return False
        End If
    End Function
    ''' <summary>
    ''' Starts as available and returns False if any disqualifying rule matches. The rules are
    ''' checked on the root window, except the rendered glass, which is taken from the window passed
    ''' in.
    ''' </summary>
    Public Shared Function CC_IsPreserveAvailable(ByVal oWindow As Window) As Boolean
        If Not oWindow Is Nothing Then
            'Walk up to the root level window.
            Dim oCurrentWindow As ParadigmPlus.Window = oWindow
            Do While Not oCurrentWindow.ParentWindow Is Nothing
                oCurrentWindow = oCurrentWindow.ParentWindow
            Loop

            Dim bIsAvailable As Boolean = True

            Dim recVinyl As Boolean = CC_IsVinyl(oCurrentWindow)
            Dim rec4500 As Boolean = CC_Is4500(oCurrentWindow)
            Dim recExteriorDoor As Boolean = CC_IsExteriorDoor(oCurrentWindow)
            Dim bDoubleHung As Boolean = CC_IsDoubleHung(oCurrentWindow)
            Dim bSingleHung As Boolean = CC_IsSingleHung(oCurrentWindow)
            Dim bTripleSlider As Boolean = CC_IsTripleSlider(oCurrentWindow)
            Dim bPictureSlider As Boolean = CC_IsPictureSlider(oCurrentWindow)
            Dim bDoubleHungBay As Boolean = CC_IsDoubleHungBay(oCurrentWindow)
            Dim bSingleHungBay As Boolean = CC_IsSingleHungBay(oCurrentWindow)
            Dim bPocketWindow As Boolean = CC_IsPocketWindow(oCurrentWindow)
            Dim bSashKit As Boolean = CC_IsSashKit(oCurrentWindow)
            Dim bIsFentechUnit As Boolean = CC_IsFenTechUnit(oCurrentWindow)
            Dim bIsWindquest As Boolean = CC_IsWindquest(oCurrentWindow)
            Dim strGlassTypeQ As String = GetQuestionCurrentBackEndValue(oCurrentWindow, "Glass", "Glass", True, "")

            If strGlassTypeQ = "Other" Then strGlassTypeQ = GetQuestionCurrentBackEndValue(oCurrentWindow, "Glass", "Other Glass", True, "")

            Dim strPerfQ As String = GetQuestionCurrentBackEndValue(oCurrentWindow, "Performance", "Performance", True, "")

            Dim strGlassSizeQ As String = GetQuestionCurrentBackEndValue(oCurrentWindow, "Glass", "Glass Size", True, "")

            ' Glass-size limits apply only when every glass pane and sub unit has positive width
            ' and height.
            If CC_RunQASizedBasedFiltering(oCurrentWindow) Then

                'get actual glass rendered for units
                Dim renderedGlassSubAsm As ParadigmPlus.WindowList = GetGlassSubAssemblies(oWindow)
                ' Unset sizes stay at 999, so they never fall below the limit of 6. A unit with
                ' one glass piece is judged on that piece alone.
                Dim glassW1 As Single = 999 'should be high number for single unit cases
                Dim glassH1 As Single = 999
                Dim GlassH2 As Single = 999
                Dim glassW3 As Single = 999

                If renderedGlassSubAsm.Count > 0 Then
                    glassW1 = renderedGlassSubAsm(0).Width
                    glassH1 = renderedGlassSubAsm(0).Height
                End If
                If renderedGlassSubAsm.Count > 1 Then
                    GlassH2 = renderedGlassSubAsm(1).Height
                End If
                If renderedGlassSubAsm.Count > 2 Then
                    glassW3 = renderedGlassSubAsm(2).Width
                End If

                'Check for Milenix Units as well as sash size validation option not working
                If strGlassSizeQ.Contains("Milenix Glass") AndAlso oCurrentWindow.glass.Count > 0 Then
                    glassW1 = oCurrentWindow.glass(0).Width
                    glassH1 = oCurrentWindow.glass(0).Height
                End If

                ' For a double hung with glass 20 wide, 10 high and a second pane 5 high, 5 < 6
                ' makes the preserve option unavailable.
                If (bDoubleHung OrElse bSingleHung OrElse bPocketWindow OrElse bSashKit OrElse bDoubleHungBay OrElse bSingleHungBay) AndAlso (glassW1 < 6 OrElse glassH1 < 6 OrElse GlassH2 < 6) Then
                    bIsAvailable = False
                End If
                If (bTripleSlider OrElse bPictureSlider) AndAlso (glassW1 < 6 OrElse glassH1 < 6 OrElse glassW3 < 6) Then
                    bIsAvailable = False
                End If

                'for all other products aside from those set above - sashes are equal, so we can filter based on simulatedmullunit w.o. checking mull cond.
                If Not (bDoubleHung OrElse bSingleHung OrElse bPocketWindow OrElse bSashKit OrElse bTripleSlider OrElse bPictureSlider OrElse bDoubleHungBay OrElse bSingleHungBay) AndAlso (glassW1 < 6 OrElse glassH1 < 6) Then
                    bIsAvailable = False
                End If
            End If
            If CC_Is118ThickDBL(oCurrentWindow) Then
                bIsAvailable = False
            End If
            ' Vinyl exterior doors are excluded unless they are 4500 units. FenTech units are
            ' excluded unless they are Windquest.
            If (recVinyl AndAlso recExteriorDoor AndAlso Not rec4500) OrElse (bIsFentechUnit AndAlso Not bIsWindquest) Then
                bIsAvailable = False
            End If
            ' Single glazing blocks the option unless the performance answer mentions impact
            ' missile or hurricane zone.
            If strGlassTypeQ = "Single Glazed" And Not (strPerfQ.Contains("Impact Missile") Or strPerfQ.Contains("Hurricane Zone")) Then
                bIsAvailable = False
            End If
            If Not bIsAvailable Then
                Return False
            Else
                'the default is always to have the prodsel "on"
                Return True
            End If
        Else
            Return Nothing
        End If
    End Function
    ''' <summary>
    ''' Returns True when every glass pane of the parent, and every sub unit found under it, has
    ''' positive width and height. An empty glass collection or a parent with no sub units passes
    ''' that part.
    ''' </summary>
    Public Shared Function CC_RunQASizedBasedFiltering(ByVal oWindow As Window) As Boolean
        If Not oWindow Is Nothing Then
            Dim bIsAvailable As Boolean
            bIsAvailable = True
            Dim oParent As ParadigmPlus.AWindow
            ' GetParentWindow is called with SubUnitTypes.None to get the unit whose glass and sub
            ' units are checked.
            oParent = GetParentWindow(oWindow, SubUnitTypes.None)
            If Not oParent.glass Is Nothing Then
                If oParent.glass.Count > 0 Then
                    For Each oGlass As ParadigmPlus.Glass In oParent.glass
                        If Not (oGlass.Width > 0 And oGlass.Height > 0) Then
                            bIsAvailable = False
                        End If
                    Next
                End If
            End If
            For Each vItem As ParadigmPlus.AWindow In CommonConstants.FindSubUnits(oParent, "")
                If Not (vItem.Width > 0 And vItem.Height > 0) Then
                    bIsAvailable = False
                End If
            Next vItem
            Return bIsAvailable
        Else
            Return Nothing
        End If

    End Function

    ''' <summary>
    ''' Returns True only for an "Oversized" nominal size on a vinyl window whose root is a double
    ''' hung.
    ''' </summary>
    Public Shared Function CC_IsOversizedVinylDH(ByVal oWindow As Window) As Boolean
        If Not oWindow Is Nothing Then
            Dim oCurrentWindow As ParadigmPlus.Window = oWindow
            Do While Not oCurrentWindow.ParentWindow Is Nothing
                oCurrentWindow = oCurrentWindow.ParentWindow
            Loop

            ' Vinyl and the nominal size are read from the window passed in; the double-hung test
            ' uses the root.
            Dim recVinyl As Boolean = CC_IsVinyl(oWindow)
            Dim rec4500 As Boolean = CC_IsDoubleHung(oCurrentWindow)
            Dim sNominalSize As String = GetQuestionCurrentBackEndValue(oWindow, "Unit", "Nominal Size", False, "")
            If recVinyl And rec4500 And sNominalSize = "Oversized" Then Return True
            Return False
        Else 'no window passed so return nothing
            Return Nothing
        End If
    End Function
#End Region

End Class
