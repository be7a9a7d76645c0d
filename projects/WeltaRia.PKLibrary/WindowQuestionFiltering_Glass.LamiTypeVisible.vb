' Decides whether one laminated glass type code applies to a window unit, and returns True only
' when the unit's answers match a rule for that code. Nearly every answer and product test is read
' from the unit's top-level window. The fractional thickness and the double-slider test are read
' from the window passed in. The glazing answer is first reduced to single, double or triple
' flags. One of three rule sets then runs: a thickness lookup for stand-alone component glass and
' other shapes, a product-and-glazing table for standard performance, or size-class tables for the
' Impact Missile D - Zone 4 performance.
Imports System.Data.OleDb
Imports WeltaRia.DBInterface.Create.Tables
Imports WeltaRia.CommonLibrary
Imports WeltaRia.DataInterface
Imports WeltaRia.Interface
Partial Public Class WindowQuestionFiltering_Glass
    Inherits VSAPKLibrary

#Region "Lamination Type Visibility"
    ''' <summary>
    ''' Returns True when strGlassType is allowed for the unit holding oWindow; strGlassType is only
    ''' read here, never reassigned, despite being ByRef. Every rule compares exact strings, so a
    ''' type code or answer spelled or spaced differently matches no Case and leaves the result
    ''' False.
    ''' </summary>
    Private Function LamiTypeVisible(ByVal oWindow As AWindow, ByRef strGlassType As String) As Boolean

        'declare local variables
        Dim blnIsAwning As Boolean
        Dim blnIsCasement As Boolean
        Dim blnIsCasementAwningPicture As Boolean
        Dim blnIsCasementAwningTransom As Boolean
        Dim blnIsCasementProduct As Boolean
        Dim blnIsDHGroup As Boolean
        Dim blnIsDirectSet As Boolean
        Dim blnIsDoor As Boolean
        Dim blnIsDoubleHung As Boolean
        Dim blnIsDoubleHungBay As Boolean
        Dim blnIsDoubleSingleHungStudio As Boolean
        Dim blnIsDoubleSingleHungTransom As Boolean
        Dim blnIsDoubleSlider As Boolean
        Dim blnIsDoubleSliding As Boolean
        Dim blnIsExteriorDoor As Boolean
        Dim blnIsFoldingDoor As Boolean
        Dim blnIsFoldingDoorOrWindow As Boolean
        Dim blnIsForgent As Boolean
        Dim blnIsForgentCasementAwningDirectSet As Boolean
        Dim blnIsForgentDoubleHungDirectSet As Boolean
        Dim blnIsLiftandSlide As Boolean
        Dim blnIsMultiSlide As Boolean
        Dim blnIsNewKDoorPanels As Boolean
        Dim blnIsOtherShape As Boolean
        Dim blnIsPictureSlider As Boolean
        Dim blnIsQuadSliding As Boolean
        Dim blnIsSashKit As Boolean
        Dim blnIsSHGroup As Boolean
        Dim blnIsSingleHung As Boolean
        Dim blnIsSingleHungBay As Boolean
        Dim blnIsSingleSliding As Boolean
        Dim blnIsSlidingDoor As Boolean
        Dim blnIsSlidingDoorTransom As Boolean
        Dim blnIsStandAloneComponentPartsGlass As Boolean
        Dim blnIsSwingingDoorTransom As Boolean
        Dim blnIsTiltTurn As Boolean
        Dim blnIsTripleSlider As Boolean
        Dim blnIsTripleSliding As Boolean
        Dim blnIsUltra As Boolean
        Dim blnIsVista As Boolean
        Dim blnIsVistaLuxe As Boolean
        Dim blnIsVistaLuxeDirectSet As Boolean
        Dim blnIsVivante As Boolean
        ' Result accumulator; starts False and is raised only by a matching rule, except in the
        ' door override and the impact branch, which can set it back to False. Whatever it holds
        ' at the end is returned.
        Dim blnIsLamiExcept As Boolean = False
        ' Glazing flags derived below from the Glass Thickness and Glass answers; exactly one of
        ' the three ends up True.
        Dim blnSingleGlazed As Boolean = False
        Dim blnDoubleGlazed As Boolean = False
        Dim blnTripleGlazed As Boolean = False

        'get the top level window of the unit
        Dim oTopWind As Window = oWindow

        ' Climb ParentWindow links to the root so that unit answers and product tests describe the
        ' whole unit rather than a sub-window; a window with no parent is its own top window.
        Do While oTopWind.ParentWindow IsNot Nothing
            oTopWind = oTopWind.ParentWindow
        Loop

        'declare local back-end value variables
        Dim strGlazing As String
        Dim strFractionalThickness As String
        Dim strGlass As String
        Dim strUnitStyle As String
        Dim strUnitType As String
        Dim strFrameStyle As String
        Dim strFrameType As String
        Dim strFrameConstruction As String
        Dim strOperation As String
        Dim strDirection As String
        Dim strPerformance As String

        'get the fractional thickness of the unit
        strGlazing = GetQuestionCurrentBackEndValue(oTopWind, "Glass", "Glass Thickness", True, "")
        ' Fractional thickness comes from oWindow itself, not the top window, so the stand-alone
        ' lookup below uses this lite's own thickness while the glazing kind still comes from the
        ' top window.
        strFractionalThickness = GetQuestionCurrentBackEndValue(oWindow, "Glass", "Fractional Glass Thickness", True, "")
        strGlass = GetQuestionCurrentBackEndValue(oTopWind, "Glass", "Glass", True, "")
        ' Names and answers differ: strUnitType holds the Model answer, strUnitStyle the Panel
        ' Thickness answer, strDirection the Panel Style answer and strFrameConstruction the Sash
        ' Construction answer, and the rules below compare them as such.
        strUnitType = GetQuestionCurrentBackEndValue(oTopWind, "Unit", "Model", True, "")
        strOperation = GetQuestionCurrentBackEndValue(oTopWind, "Unit", "Operation", True, "")
        strFrameType = GetQuestionCurrentBackEndValue(oTopWind, "Unit", "Frame Type", True, "")
        strFrameStyle = GetQuestionCurrentBackEndValue(oTopWind, "Unit", "Frame Style", True, "")
        strFrameConstruction = GetQuestionCurrentBackEndValue(oTopWind, "Unit", "Sash Construction", True, "")
        strUnitStyle = GetQuestionCurrentBackEndValue(oTopWind, "Unit", "Panel Thickness", True, "")
        strDirection = GetQuestionCurrentBackEndValue(oTopWind, "Unit", "Panel Style", True, "")
        strPerformance = GetQuestionCurrentBackEndValue(oTopWind, "Performance", "Performance", True, "")

        ' Every product test is computed up front, whichever branch later runs, and all but the
        ' double-slider test look at the top window.
        blnIsExteriorDoor = CC_IsExteriorDoor(oTopWind)
        blnIsLiftandSlide = CC_IsLiftandSlide(oTopWind)
        blnIsMultiSlide = CC_IsMultiSlide(oTopWind)
        blnIsDoor = CC_IsDoor(oTopWind)
        blnIsUltra = CC_IsUltra(oTopWind)
        blnIsVista = CC_IsVinyl(oTopWind)
        blnIsVistaLuxe = CC_IsVistaLuxe(oTopWind)
        blnIsVivante = CC_IsVivante(oTopWind)
        blnIsSlidingDoor = CC_IsSlidingDoor(oTopWind)
        blnIsSlidingDoorTransom = CC_IsSlidingDoorTransom(oTopWind)
        blnIsSwingingDoorTransom = CC_IsSwingingDoorTransom(oTopWind)
        blnIsDHGroup = CC_IsDHGroup(oTopWind)
        blnIsSHGroup = CC_IsSHGroup(oTopWind)
        blnIsSashKit = CC_IsSashKit(oTopWind)
        blnIsDoubleSingleHungStudio = CC_IsDoubleSingleHungStudio(oTopWind)
        blnIsDoubleHung = CC_IsDoubleHung(oTopWind)
        blnIsSingleHung = CC_IsSingleHung(oTopWind)
        blnIsDoubleHungBay = CC_IsDoubleHungBay(oTopWind)
        blnIsSingleHungBay = CC_IsSingleHungBay(oTopWind)
        blnIsTripleSlider = CC_IsTripleSlider(oTopWind)
        blnIsPictureSlider = CC_IsPictureSlider(oTopWind)
        ' The double-slider test is applied to oWindow rather than the top window.
        blnIsDoubleSlider = CC_IsDoubleSlider(oWindow)
        blnIsDoubleSingleHungTransom = CC_IsDoubleSingleHungTransom(oTopWind)
        blnIsCasement = CC_IsCasement(oTopWind)
        blnIsAwning = CC_IsAwning(oTopWind)
        blnIsCasementAwningPicture = CC_IsCasementAwningPicture(oTopWind)
        blnIsCasementAwningTransom = CC_IsCasementAwningTransom(oTopWind)
        blnIsCasementProduct = CC_IsCasementProduct(oTopWind)
        blnIsTiltTurn = CC_IsTiltTurn(oTopWind)
        blnIsFoldingDoorOrWindow = CC_IsFoldingDoorOrWindow(oTopWind)
        blnIsFoldingDoor = CC_IsFoldingDoor(oTopWind)
        blnIsNewKDoorPanels = CC_IsNewKDoorPanels(oTopWind)
        blnIsDirectSet = CC_IsDirectSet(oTopWind)
        blnIsVistaLuxeDirectSet = CC_IsVistaLuxeDirectSet(oTopWind)
        blnIsStandAloneComponentPartsGlass = CC_IsStandAloneComponentPartsGlass(oTopWind)
        blnIsOtherShape = CC_IsOtherShape(oTopWind)

        blnIsSingleSliding = CC_IsSingleSliding(oTopWind)
        blnIsDoubleSliding = CC_IsDoubleSliding(oTopWind)
        blnIsTripleSliding = CC_IsTripleSliding(oTopWind)
        blnIsQuadSliding = CC_IsQuadSliding(oTopWind)

        'declare and set local product requirements
        blnIsForgent = CC_IsForgent(oTopWind)
        blnIsForgentCasementAwningDirectSet = CC_IsForgentCasementAwningDirectSet(oTopWind)
        blnIsForgentDoubleHungDirectSet = CC_IsForgentDoubleHungDirectSet(oTopWind)

        ' Exit Function without assigning a return value returns Boolean's default, False, so no
        ' laminated type is allowed for such units, whatever their glazing or performance.
        If CC_Is118ThickDBL(oTopWind) Then Exit Function

        'if the main glass unit is single glazed then set the local flag accordingly
        If strGlazing = "Single Glazed" Then
            ' An empty Glass Thickness answer falls back to the Glass answer, but only for
            ' detecting single glazing.
            blnSingleGlazed = True
        ElseIf strGlazing = "" AndAlso strGlass = "Single Glazed" Then
            blnSingleGlazed = True
        End If
        'if the main glass unit is double glazed then set the local flag accordingly
        If strGlazing = "Double Glazed" Then
            blnDoubleGlazed = True

        ElseIf (Not blnSingleGlazed) And (strGlazing <> "Triple Glazed") Then
            'assume double glazed if not single glazed
            blnDoubleGlazed = True

        ElseIf strGlazing = "Triple Glazed" Then
            ' No rule below requires the triple flag; because triple glazing leaves the single and
            ' double flags False, every glazing-dependent condition fails for such units.
            blnTripleGlazed = True
        End If

        'GET LITE REQUIREMENTS

        If blnIsStandAloneComponentPartsGlass Or blnIsOtherShape Then

            ' Stand-alone component glass and other shapes skip the performance rules: the type is
            ' allowed only when oWindow's fractional thickness equals the one thickness listed for
            ' it, with separate tables for single and double glazing. Example: single glazed Lami7
            ' at 1/4 inch gives True, at 3/8 inch False; triple glazed always gives False here.
            If blnSingleGlazed Then

                Select Case strGlassType

                    Case "Lami1", "Lami8", "Lami10", "Lami19"
                        If (strFractionalThickness = "3/8""") Then blnIsLamiExcept = True

                    Case "Lami7"
                        If (strFractionalThickness = "1/4""") Then blnIsLamiExcept = True

                    Case "Lami5", "Lami9", "Lami12"
                        If (strFractionalThickness = "1/2""") Then blnIsLamiExcept = True

                    Case "Lami6", "Lami11", "Lami17"
                        If (strFractionalThickness = "7/16""") Then blnIsLamiExcept = True

                    Case "Lami13", "Lami18"
                        If (strFractionalThickness = "9/16""") Then blnIsLamiExcept = True

                End Select

            ElseIf blnDoubleGlazed Then

                ' Double-glazed thickness table; a type missing here, such as any code from the
                ' single-glazed table, stays False even when the thickness would match.
                Select Case strGlassType

                    Case "Lami20", "Lami21", "Lami22", "Lami23", "Lami24", "Lami25", "Lami26", "Lami27", "Lami28", "Lami29-TE", "Lami30", _
                    "Lami36", "Lami42", "Lami47", "Lami53", "Lami54", "Lami60", "Lami61", "Lami62", "Lami63", "Lami64", "Lami65", "Lami66", _
                    "Lami69", "Lami71", "Lami72", "Lami73", "Lami74"

                        If strFractionalThickness = "7/8""" Then blnIsLamiExcept = True

                    Case "Lami37", "Lami80", "Lami80-TE", "Lami81", "Lami81-TE", "Lami82", "Lami83", "Lami85", "Lami85-TE"

                        If (strFractionalThickness = "15/16""") Then blnIsLamiExcept = True

                    Case "Lami35", "Lami45", "Lami49", "Lami84"

                        If (strFractionalThickness = "1""") Then blnIsLamiExcept = True

                    Case "Lami38", "Lami38-TE", "Lami46", "Lami48", "Lami50", "Lami68", "Lami68-TE"

                        If (strFractionalThickness = "1 1/16""") Then blnIsLamiExcept = True

                    Case "Lami34", "Lami43", "Lami43-TE", "Lami44", "Lami56", "Lami56-TE", "Lami57", "Lami57-TE", "Lami58", "Lami67", "Lami70"

                        If strFractionalThickness = "1 1/4""" Then blnIsLamiExcept = True

                    Case "Lami40", "Lami55"
                        If strFractionalThickness = "1 3/8""" Then blnIsLamiExcept = True

                End Select


            End If

        ElseIf strPerformance = "Standard Performance" Then
            ' Standard performance runs three passes in order. This Select can raise the result
            ' per type. The next If can raise it for a fixed list of double-glazed types. The door
            ' check last can force listed types back to False, so later passes win over earlier
            ' ones.
            Select Case strGlassType

                Case "Lami1", "Lami5", "Lami6", "Lami7", "Lami8", "Lami9", "Lami10", "Lami11", "Lami12", "Lami13", _
                        "Lami14", "Lami17", "Lami18", "Lami19"
                    ' Needs no product test, only single glazing; none of these codes appear in
                    ' the door override list below, so a True here is kept.
                    If blnSingleGlazed Then blnIsLamiExcept = True

                Case "Lami38", "Lami38-TE", "Lami68", "Lami68-TE"
                    ' Requires lift-and-slide or direct set plus double glazing; Lami38 and Lami68
                    ' are absent from the door override list, so a True here survives.
                    If (blnIsLiftandSlide Or blnIsDirectSet) And blnDoubleGlazed Then blnIsLamiExcept = True

                Case "Lami43", "Lami43-TE"
                    'FOR LAMI43 Added Casement, Awning Direct Set only
                    Dim blnIsDirectSetLami43 As Boolean = strUnitType.Contains("EP Crank Out") Or _
                            strUnitType.Contains("EP Push Out") Or _
                            strUnitType.Contains("XL Crank Out") Or _
                            strUnitType.Contains("Majesta") Or _
                            (blnIsTiltTurn And blnIsUltra) Or blnIsDirectSet Or _
                            ((blnIsExteriorDoor Or blnIsMultiSlide Or blnIsSlidingDoor Or blnIsFoldingDoor) _
                            And strUnitStyle = "2 1/4""" And (strDirection = "Full Lite" Or strFrameConstruction = "Fixed Panel")) Or _
                            strUnitStyle = "2 1/8"""

                    ' blnIsDirectSetLami43 holds for models containing EP Crank Out, EP Push Out,
                    ' XL Crank Out or Majesta, Ultra tilt-turn, any direct set, and door-type
                    ' products with 2 1/4 inch panel thickness that are Full Lite or Fixed Panel.
                    ' It also holds for any unit answering 2 1/8 inch. The type is allowed when
                    ' double glazed and that holds, or a 2 1/4 inch Vista Luxe exterior door or
                    ' swinging door transom, or a Vista Luxe casement, awning or Vista Luxe direct
                    ' set with frame style blank, Flush, Accent Plus or Accent 2.0.
                    If ((blnIsDirectSetLami43) Or ((strUnitStyle = "2 1/4""" AndAlso blnIsVistaLuxe) And (blnIsExteriorDoor _
                        Or blnIsSwingingDoorTransom)) Or (blnIsVistaLuxe And (blnIsCasement Or blnIsAwning Or blnIsVistaLuxeDirectSet) _
                         And (strFrameStyle = "" Or strFrameStyle = "Flush" Or strFrameStyle = "Accent Plus" Or strFrameStyle = "Accent 2.0") _
                         )) And blnDoubleGlazed Then blnIsLamiExcept = True

                Case "Lami56", "Lami56-TE"
                    'FOR LAMI56 Added Casement, Awning, Picture, Direct Set
                    Dim blnIsDirectSetLami56 As Boolean = strUnitType.Contains("EP Crank Out") Or _
                            strUnitType.Contains("EP Push Out") Or _
                            strUnitType.Contains("XL Crank Out") Or _
                            strUnitType.Contains("Majesta") Or _
                            (blnIsTiltTurn And blnIsUltra) Or blnIsDirectSet Or _
                            ((blnIsExteriorDoor Or blnIsMultiSlide Or blnIsSlidingDoor Or blnIsFoldingDoor) _
                            And strUnitStyle = "2 1/4""" And (strDirection = "Full Lite" Or strFrameConstruction = "Fixed Panel")) Or _
                            strUnitStyle = "2 1/8"""

                    ' Same groups as the Lami43 rule plus one more: a Vista Luxe single, double,
                    ' triple or quad sliding unit. Example: a double-glazed Vista Luxe double
                    ' sliding unit matching none of the other groups is allowed through that last
                    ' group alone.
                    If ((blnIsDirectSetLami56) Or _
                        ((strUnitStyle = "2 1/4""" AndAlso blnIsVistaLuxe) And (blnIsExteriorDoor Or blnIsSwingingDoorTransom)) Or _
                        (blnIsVistaLuxe And (blnIsCasement Or blnIsAwning Or blnIsVistaLuxeDirectSet) _
                         And (strFrameStyle = "" Or strFrameStyle = "Flush" Or strFrameStyle = "Accent Plus" Or strFrameStyle = "Accent 2.0")) Or _
                        (blnIsVistaLuxe And (blnIsSingleSliding Or blnIsDoubleSliding Or blnIsTripleSliding Or blnIsQuadSliding))) _
                        And blnDoubleGlazed Then blnIsLamiExcept = True

                ' Allowed when double glazed and the Frame Type answer is OGEE Direct Set, Beveled
                ' Direct Set or Direct Set, or the model contains XL Crank Out, EP Crank Out or EP
                ' Push Out, or the unit is Vivante.
                Case "Lami34", "Lami44", "Lami70", "Lami58", "Lami67"
                    'FOR LAMI34, LAMI44, LAMI70, LAMI58, AND LAMI67 Direct Set
                    If ((strFrameType = "OGEE Direct Set") Or (strFrameType = "Beveled Direct Set") _
                            Or (strFrameType = "Direct Set") Or strUnitType.Contains("XL Crank Out") _
                             Or strUnitType.Contains("EP Crank Out") Or strUnitType.Contains("EP Push Out") _
                             Or blnIsVivante) And _
                           blnDoubleGlazed Then _
                    blnIsLamiExcept = True

                ' Same as the previous rule, widened to Ultra single, double, triple or quad
                ' sliding units.
                Case "Lami57", "Lami57-TE"
                    'FOR LAMI57 Direct Set; Ultra sliders
                    If ((strFrameType = "OGEE Direct Set") Or (strFrameType = "Beveled Direct Set") _
                            Or (strFrameType = "Direct Set") Or strUnitType.Contains("XL Crank Out") _
                            Or strUnitType.Contains("EP Crank Out") Or strUnitType.Contains("EP Push Out") _
                            Or blnIsVivante Or (blnIsUltra And (blnIsSingleSliding Or blnIsDoubleSliding Or blnIsTripleSliding Or blnIsQuadSliding))) _
                            And blnDoubleGlazed Then blnIsLamiExcept = True

            End Select

            ' And binds tighter than Or, so the Traditional-model condition qualifies only the
            ' hung, sash kit, studio and hung-transom group. Lift-and-slide, double slider, triple
            ' slider, blnIsNewKDoorPanels and the Craftsman model exclude on their own. Every
            ' other double-glazed unit gets the listed types, on top of what the first Select
            ' decided.
            If Not (blnIsLiftandSlide Or blnIsDoubleSlider Or blnIsTripleSlider Or (blnIsDHGroup Or blnIsSHGroup Or blnIsSashKit _
                          Or blnIsDoubleSingleHungStudio Or blnIsDoubleSingleHungTransom) And strUnitType.Contains("Traditional") Or blnIsNewKDoorPanels Or strUnitType = "Craftsman") And blnDoubleGlazed Then
                ' Every Case sets True and none sets False, so a True from the first Select is
                ' never lost here and an unlisted type keeps its earlier value.
                Select Case strGlassType

                    Case "Lami20"
                        blnIsLamiExcept = True
                    Case "Lami21", "Lami60"
                        blnIsLamiExcept = True
                    Case "Lami22", "Lami61"
                        blnIsLamiExcept = True
                    Case "Lami23", "Lami62"
                        blnIsLamiExcept = True
                    Case "Lami24", "Lami63"
                        blnIsLamiExcept = True
                    Case "Lami25", "Lami64"
                        blnIsLamiExcept = True
                    Case "Lami27", "Lami65"
                        blnIsLamiExcept = True
                    Case "Lami28", "Lami66"
                        blnIsLamiExcept = True
                    Case "Lami30"
                        blnIsLamiExcept = True
                    Case "Lami42", "Lami69"
                        blnIsLamiExcept = True
                    Case "Lami47"
                        blnIsLamiExcept = True
                    Case "Lami53", "Lami54"
                        blnIsLamiExcept = True
                    Case "Lami26", "Lami29-TE"
                        blnIsLamiExcept = True
                    Case "Lami74"
                        blnIsLamiExcept = True
                End Select

            End If

            ' Door-type products get a final override: listed types are forced to False even if
            ' either pass above made them True. Example: Lami20 on a double-glazed exterior door
            ' that hit none of the exclusions is set True by the previous Select, then False here.
            If blnIsExteriorDoor Or blnIsSlidingDoor Or blnIsFoldingDoor Or blnIsMultiSlide Then

                Select Case strGlassType

                    Case "Lami20", "Lami21", "Lami23", "Lami24", "Lami25", "Lami26", "Lami28", _
                         "Lami36", "Lami37", "Lami41", "Lami43", "Lami46", "Lami49", "Lami50", "Lami58", "Lami60", "Lami62", _
                         "Lami63", "Lami64", "Lami66", "Lami53", "Lami55", "Lami56", "Lami57", "Lami72", "Lami74", "Lami80", _
                         "Lami81", "Lami82", "Lami83", "Lami85"
                        blnIsLamiExcept = False

                End Select

            End If

        ElseIf strPerformance = "Impact Missile D - Zone 4" Then

            ' Impact zone 4 rules apply only when CC_IsForgent holds; other units keep the initial
            ' False. Size classes use oWindow's Width and Height, not the top window's.
            If blnIsForgent Then
                'determine the size class of the unit
                Dim blnSmallSize As Boolean = False
                Dim blnMediumSize As Boolean = False
                Dim blnLargeSize As Boolean = False

                ' Picture units count as small only when they fit 35.5 by 71.5 in either
                ' orientation; otherwise no size flag is set, and the selection below treats that
                ' as not small.
                If blnIsCasementAwningPicture Then
                    If oWindow.Width <= 35.5 And oWindow.Height <= 71.5 Then
                        blnSmallSize = True
                    ElseIf oWindow.Width <= 71.5 And oWindow.Height <= 35.5 Then
                        blnSmallSize = True
                    End If
                ElseIf blnIsForgentCasementAwningDirectSet Then
                    ' Small means the short side is at most 28.5, or above 28.501 up to 35.5, with
                    ' the other side at most 71.5, in either orientation. Medium is width up to
                    ' 55.5 and height up to 85.5, not rotated. Anything else is large. Example: 40
                    ' wide by 80 high misses every small test and lands in medium.
                    If oWindow.Width <= 28.5 And oWindow.Height <= 71.5 Then
                        blnSmallSize = True
                    ElseIf oWindow.Width <= 71.5 And oWindow.Height <= 28.5 Then
                        blnSmallSize = True
                    ElseIf (oWindow.Width > 28.501 AndAlso oWindow.Width <= 35.5) And oWindow.Height <= 71.5 Then
                        blnSmallSize = True
                    ElseIf oWindow.Width <= 71.5 And (oWindow.Height > 28.501 AndAlso oWindow.Height <= 35.5) Then
                        blnSmallSize = True
                    ElseIf oWindow.Width <= 55.5 And oWindow.Height <= 85.5 Then
                        blnMediumSize = True
                    Else
                        blnLargeSize = True
                    End If
                ElseIf blnIsForgentDoubleHungDirectSet Then
                    ' Double-hung direct sets use one small band, 28.5 by 71.5 in either
                    ' orientation, and a wider medium limit of 59.5 wide by 85.5 high before
                    ' falling to large.
                    If oWindow.Width <= 28.5 And oWindow.Height <= 71.5 Then
                        blnSmallSize = True
                    ElseIf oWindow.Width <= 71.5 And oWindow.Height <= 28.5 Then
                        blnSmallSize = True
                    ElseIf oWindow.Width <= 59.5 And oWindow.Height <= 85.5 Then
                        blnMediumSize = True
                    Else
                        blnLargeSize = True
                    End If
                End If

                ' Casement or awning is tested first, so whatever its size such a unit allows only
                ' Lami80 and Lami80-TE; the picture and direct-set size rules apply only when this
                ' test fails.
                If blnIsCasement Or blnIsAwning Then
                    Select Case strGlassType
                        Case "Lami80", "Lami80-TE"
                            blnIsLamiExcept = True
                        Case Else
                            blnIsLamiExcept = False
                    End Select
                ElseIf blnIsCasementAwningPicture Then
                    ' Small picture units allow only the Lami85 types; every other picture unit
                    ' allows only the Lami80 types.
                    If blnSmallSize Then
                        Select Case strGlassType
                            Case "Lami85", "Lami85-TE"
                                blnIsLamiExcept = True
                            Case Else
                                blnIsLamiExcept = False
                        End Select
                    Else
                        Select Case strGlassType
                            Case "Lami80", "Lami80-TE"
                                blnIsLamiExcept = True
                            Case Else
                                blnIsLamiExcept = False
                        End Select
                    End If
                ElseIf blnIsForgentCasementAwningDirectSet Or blnIsForgentDoubleHungDirectSet Then
                    ' Continuing the 40 by 80 casement-awning direct set example, the medium class
                    ' allows Lami80, Lami80-TE, Lami85 and Lami85-TE and sets every other type
                    ' False.
                    If blnSmallSize Then
                        Select Case strGlassType
                            Case "Lami81", "Lami81-TE", "Lami85", "Lami85-TE"
                                blnIsLamiExcept = True
                            Case Else
                                blnIsLamiExcept = False
                        End Select
                    ElseIf blnMediumSize Then
                        Select Case strGlassType
                            Case "Lami80", "Lami80-TE", "Lami85", "Lami85-TE"
                                blnIsLamiExcept = True
                            Case Else
                                blnIsLamiExcept = False
                        End Select
                    ElseIf blnLargeSize Then
                        Select Case strGlassType
                            Case "Lami80", "Lami80-TE", "Lami81", "Lami85", "Lami85-TE"
                                blnIsLamiExcept = True
                            Case Else
                                blnIsLamiExcept = False
                        End Select
                    Else
                        blnIsLamiExcept = False
                    End If
                Else
                    ' Units that are none of casement, awning, picture or the two direct sets get
                    ' no laminated type under this performance.
                    blnIsLamiExcept = False
                End If
            End If

        End If

        ' False is returned for any performance answer other than the two handled, and for
        ' triple-glazed units outside the impact branch.
        Return blnIsLamiExcept

    End Function

#End Region

End Class
