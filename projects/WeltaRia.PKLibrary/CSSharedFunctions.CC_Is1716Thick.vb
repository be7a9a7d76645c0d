' Shared Boolean predicates classify a configured unit by glass thickness, model, series, shape,
' door type, hardware and quote settings. Most walk the ParentWindow chain up to the top-level
' window. They then read a current back-end answer with GetQuestionCurrentBackEndValue(window,
' section, question, flag) and compare it to exact strings; others test SeriesName, Shape, the
' parent windowset's Name, or the quote header XML. Several build on each other: the 1-1/4" check
' excludes the other thickness checks, the direct-set check excludes complementary products, and
' the Baldwin finish check requires a Baldwin handle. The functions keep no state of their own, so
' each call reads the answers afresh.
Imports System
Imports System.Collections.Generic
Imports System.Xml
Imports WeltaRia
Imports WeltaRia.CommonLibrary
Imports WeltaRia.CommonLibrary.UserUtilities

Partial Public Class CSSharedFunctions
    Inherits WeltaRia.VSAPKLibrary


    ''' <summary>
    '''     Is For 1-7/16" wood glass thickness
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function CC_Is1716Thick(ByVal oWindow As Window) As Boolean
        ' A Nothing window counts as not 1-7/16"; otherwise the answer is read from the top-level
        ' window, so any sub-unit reports the thickness chosen for the whole unit.
        If oWindow Is Nothing Then Return False
        Dim oParentWindow As Window = oWindow
        While oParentWindow.ParentWindow IsNot Nothing
            oParentWindow = oParentWindow.ParentWindow
        End While

        Dim strGlassFractionalThickness As String = GetQuestionCurrentBackEndValue(oParentWindow, "Glass", "Fractional Glass Thickness", True)
        ' Only the exact answer 1 7/16" counts; a missing or empty answer falls through to False.
        If strGlassFractionalThickness IsNot Nothing AndAlso strGlassFractionalThickness <> "" Then
            If strGlassFractionalThickness = "1 7/16""" Then
                Return True
            End If
        End If
        Return False
    End Function

    ''' <summary>
    '''     Is For 1-1/8" wood Double Glass
    ''' </summary>
    ''' <param name="oWindow"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function CC_Is118ThickDBL(ByVal oWindow As Window) As Boolean
        ' The walk starts from oWindow without a Nothing test, so the caller must pass a window.
        Dim oParentWindow As Window = oWindow
        While oParentWindow.ParentWindow IsNot Nothing
            oParentWindow = oParentWindow.ParentWindow
        End While
        ' All inputs are read from the top-level window up front, while the glass sub-units below
        ' are searched from oWindow itself.
        Dim IsVistaLuxe As Boolean = CC_IsVistaLuxeDirectSet(oParentWindow)
        Dim IsStandAloneComponentPartsGlass As Boolean = CC_IsStandAloneComponentPartsGlass(oParentWindow)
        Dim GlassFDPRating As String = GetQuestionCurrentBackEndValue(oParentWindow, "Component Parts", "Minimum DP Rating For Glass", True)
        Dim GlassFractionalThickness As String = GetQuestionCurrentBackEndValue(oParentWindow, "Glass", "Fractional Glass Thickness", True)
        Dim GlassWholeThickness As String = GetQuestionCurrentBackEndValue(oParentWindow, "Glass", "Glass Thickness", True)
        Dim Glasses As New WindowList()
        Glasses.AddRange(CommonConstants.FindSubUnits(oWindow, "Glass"))
        ' Finds the glass with the largest area and keeps its width and height. Dividing by 144
        ' scales every area the same way, so it does not change which glass wins. The comparison
        ' is strict, so on a tie the first glass found is kept. With no glass found both
        ' dimensions stay 0, and the size test below fails.
        Dim CurrentGlassWidth As Single = 0
        Dim CurrentGlassHeight As Single = 0
        Dim CurrentGlassArea As Single = 0
        For Each Glass As AWindow In Glasses
            If ((Glass.Width * Glass.Height) / 144) > CurrentGlassArea Then
                CurrentGlassWidth = Glass.Width
                CurrentGlassHeight = Glass.Height
                CurrentGlassArea = (Glass.Width * Glass.Height) / 144
            End If
        Next

        ' Needs Double glass, a largest glass over 82 in both directions, a rectangle, and either
        ' a VistaLuxe direct set or a stand-alone component-parts glass with a DP50 rating at 1
        ' 1/8". For example, an 84 by 90 pane qualifies on size, but 84 by 80 does not, because
        ' both sides must exceed 82. And and Or do not short-circuit in VB, so every operand,
        ' including CC_IsRectangle, is evaluated on each call.
        If GlassWholeThickness.Contains("Double") And (CurrentGlassWidth > 82 And CurrentGlassHeight > 82) And (IsVistaLuxe Or (IsStandAloneComponentPartsGlass And GlassFDPRating.Contains("DP50") And GlassFractionalThickness = "1 1/8""")) And CC_IsRectangle(oParentWindow) Then
            Return True
        End If

        Return False
    End Function

    ''' <summary>
    '''     Is For glass product 1-1/8" wood thickness
    ''' </summary>
    ''' <param name="oWindow"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function CC_Is118Thick(ByVal oWindow As Window) As Boolean
        ' There are two independent ways to reach True. One is Triple glass on an Ultra model that
        ' is a single, double, triple or quad slider. The other is a fractional thickness answer
        ' of exactly 1 1/8".
        If oWindow IsNot Nothing Then
            Dim oParentWindow As Window = oWindow
            While oParentWindow.ParentWindow IsNot Nothing
                oParentWindow = oParentWindow.ParentWindow
            End While

            Dim strGlassWholeThickness As String = GetQuestionCurrentBackEndValue(oParentWindow, "Glass", "Glass Thickness", True)
            Dim strGlassFractionalThickness As String = GetQuestionCurrentBackEndValue(oParentWindow, "Glass", "Fractional Glass Thickness", True)

            ' All five model checks run before either test, even when the glass answer will make
            ' them irrelevant.
            Dim IsUltra As Boolean = CC_IsUltra(oParentWindow)
            Dim IsSingleSliding As Boolean = CC_IsSingleSliding(oParentWindow)
            Dim IsDoubleSliding As Boolean = CC_IsDoubleSliding(oParentWindow)
            Dim IsTripleSliding As Boolean = CC_IsTripleSliding(oParentWindow)
            Dim IsQuadSliding As Boolean = CC_IsQuadSliding(oParentWindow)
            ' Triple glass on a unit that is not an Ultra slider does not return here. It can
            ' still qualify through the fractional answer below.
            If strGlassWholeThickness IsNot Nothing AndAlso strGlassWholeThickness <> "" AndAlso strGlassWholeThickness.Contains("Triple") Then
                If IsUltra And (IsSingleSliding Or IsDoubleSliding Or IsTripleSliding Or IsQuadSliding) Then
                    Return True
                End If
            End If
            If strGlassFractionalThickness IsNot Nothing AndAlso strGlassFractionalThickness <> "" AndAlso strGlassFractionalThickness = "1 1/8""" Then
                Return True
            End If
        End If
        Return False
    End Function

    ''' <summary>
    '''     Is For glass product 1-1/4" Wood Thickness
    ''' </summary>
    ''' <param name="oWindow"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function CC_Is125Thick(ByVal oWindow As Window) As Boolean
        ' Triple glass on an Ultra sliding unit makes CC_Is118Thick True, so such a unit is
        ' excluded from the Triple branch here and reports 1-1/8" instead.
        If oWindow Is Nothing Then Return False
        Dim oParentWindow As Window = oWindow
        While oParentWindow.ParentWindow IsNot Nothing
            oParentWindow = oParentWindow.ParentWindow
        End While

        Dim strGlassWholeThickness As String = GetQuestionCurrentBackEndValue(oParentWindow, "Glass", "Glass Thickness", True)
        Dim strGlassFractionalThickness As String = GetQuestionCurrentBackEndValue(oParentWindow, "Glass", "Fractional Glass Thickness", True)

        ' Triple glass counts as 1-1/4 unless the unit already qualifies as 1-3/8, 7/8,
        ' 1-1/8 or 1-7/16. All four checks sit inside the negated group, so Triple plus
        ' 1-7/16 returns False here.
        If strGlassWholeThickness IsNot Nothing AndAlso strGlassWholeThickness <> "" AndAlso strGlassWholeThickness.Contains("Triple") AndAlso (Not (CC_Is138Thick(oParentWindow) Or CC_Is78Thick(oParentWindow) Or CC_Is118Thick(oParentWindow) Or CC_Is1716Thick(oParentWindow))) Then
            Return True
        End If
        ' Checked independently of the Triple branch. A fractional answer of 1 1/4" is enough on
        ' its own, whatever the whole glass thickness.
        If strGlassFractionalThickness IsNot Nothing AndAlso strGlassFractionalThickness <> "" AndAlso strGlassFractionalThickness = "1 1/4""" Then
            Return True
        End If

        Return False
    End Function

    ''' <summary>
    '''     Is For Majesta double hung product
    ''' </summary>
    ''' <param name="oWindow"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function CC_IsMajestaDH(ByVal oWindow As Window) As Boolean
        ' Only the model answer Majesta matches; Match Majesta Profile does not, unlike
        ' CC_IsMajestaProduct.
        If oWindow Is Nothing Then Return False
        Dim oParentWindow As Window = oWindow
        While oParentWindow.ParentWindow IsNot Nothing
            oParentWindow = oParentWindow.ParentWindow
        End While
        Dim Model As String = GetQuestionCurrentBackEndValue(oParentWindow, "Unit", "Model", True)

        If Model = "Majesta" Then
            Return True
        End If
        Return False
    End Function

    ''' <summary>
    '''     Is Used For Majesta Products
    ''' </summary>
    ''' <param name="oWindow"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function CC_IsMajestaProduct(ByVal oWindow As Window) As Boolean
        If oWindow Is Nothing Then Return False
        Dim oParentWindow As Window = oWindow
        While oParentWindow.ParentWindow IsNot Nothing
            oParentWindow = oParentWindow.ParentWindow
        End While
        Dim Model As String = GetQuestionCurrentBackEndValue(oParentWindow, "Unit", "Model", True)

        ' Accepts the Majesta model itself and units matched to its profile.
        If Model = "Majesta" Or Model = "Match Majesta Profile" Then
            Return True
        End If
        Return False
    End Function
    ''' <summary>
    ''' True only when the top-level window is a Majesta model and the Nominal Size answer is
    ''' exactly Oversized. Nominal Size is read from the window passed in, not the top-level one,
    ''' with False as the last argument.
    ''' </summary>
    Public Shared Function CC_IsOversizedMajestaDH(ByVal oWindow As Window) As Boolean
        If oWindow Is Nothing Then Return False
        Dim oParentWindow As Window = oWindow
        While oParentWindow.ParentWindow IsNot Nothing
            oParentWindow = oParentWindow.ParentWindow
        End While

        Dim NominalSize As String = GetQuestionCurrentBackEndValue(oWindow, "Unit", "Nominal Size", False)
        If CC_IsMajestaDH(oParentWindow) Then

            If NominalSize = "Oversized" Then
                Return True
            End If
        End If
        Return False
    End Function
    ''' <summary>
    '''     Is For Magnum product
    ''' </summary>
    ''' <param name="oWindow"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function CC_IsMagnumProduct(ByVal oWindow As Window) As Boolean
        ' Accepts the Magnum model and units matched to its profile, read from the top-level
        ' window.
        If oWindow Is Nothing Then Return False
        Dim oParentWindow As Window = oWindow
        While oParentWindow.ParentWindow IsNot Nothing
            oParentWindow = oParentWindow.ParentWindow
        End While
        Dim Model As String = GetQuestionCurrentBackEndValue(oParentWindow, "Unit", "Model", True)

        If Model = "Magnum" Or Model = "Match Magnum Profile" Then
            Return True
        End If
        Return False
    End Function

    ''' <summary>
    '''     Is Used For Custom Size Products to ensure they Exception to Remod by Size
    ''' </summary>
    ''' <param name="oWindow"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function CC_IsRemodbyCustomSizeForPricingException(ByVal oWindow As Window) As Boolean
        ' Requires the window to sit in a windowset before the size rule is delegated; a loose
        ' window is never treated as the exception.
        If oWindow Is Nothing Then Return False
        If oWindow.ParentWindowset Is Nothing Then Return False
        Return DetermineIfRemodbyCustomSize(oWindow)
    End Function

#Region "Geometric Shape"


    ''' <summary>
    ''' For Forgent 1.0 units, oversize comes from fixed size limits; for every other unit it comes
    ''' from the Nominal Size answer.
    ''' </summary>
    Public Shared Function CC_IsOversized(ByVal oWindow As Window) As Boolean
        If oWindow Is Nothing Then Return False
        Dim oParentWindow As Window = oWindow
        While Not (oParentWindow.ParentWindow Is Nothing)
            oParentWindow = oParentWindow.ParentWindow
        End While
        Dim Model As String = GetQuestionCurrentBackEndValue(oWindow, "Unit", "Model", True)
        If CC_IsForgent1_0(oWindow) Then
            ' A double hung is oversized when it is wider than 47.5 or taller than 71.5; for
            ' example, 48 by 60 returns True. The test is a single combined condition. A double
            ' hung within both limits therefore falls through to the ElseIf, and the other model
            ' checks are tried on it.
            If (CC_IsDoubleHung(oWindow)) And (oWindow.Width > 47.5 Or oWindow.Height > 71.5) Then
                Return True
            ElseIf (CC_IsDoubleHungStudio(oWindow) Or CC_IsForgentDoubleHungDirectSet(oWindow) Or CC_IsForgentSlidingWindow(oWindow)) Then
                ' Studio double hung, direct-set double hung and sliding Forgent units share one
                ' limit of 71.5 in both directions. For example, 72 by 50 returns True and 70 by
                ' 70 returns False.
                If oWindow.Width > 71.5 Or oWindow.Height > 71.5 Then
                    Return True
                End If
            End If
        Else
            ' Here the window passed in supplies the answer, not the top-level window.
            If GetQuestionCurrentBackEndValue(oWindow, "Unit", "Nominal Size", False) = "Oversized" Then
                Return True
            End If
        End If
        Return False
    End Function


    ''' <summary>
    ''' Bay and bow checks need a parent windowset and pass the windowset type by name, so the same
    ''' helper serves both shapes.
    ''' </summary>
    Public Shared Function CC_IsOversizedBay(ByVal oWindow As Window) As Boolean
        If oWindow Is Nothing Then Return False
        If oWindow.ParentWindowset Is Nothing Then Return False
        Dim WindowsetType As String = "Bay"
        Return DetermineOversizedBayBow(oWindow, WindowsetType)
    End Function

    Public Shared Function CC_IsOversizedBow(ByVal oWindow As Window) As Boolean
        If oWindow Is Nothing Then Return False
        If oWindow.ParentWindowset Is Nothing Then Return False
        Dim WindowsetType As String = "Bow"
        Return DetermineOversizedBayBow(oWindow, WindowsetType)
    End Function


    ''' <summary>
    ''' Width-only variant of the bay check, using the same windowset guard and type string.
    ''' </summary>
    Public Shared Function CC_IsOversizedBayWidth(ByVal oWindow As Window) As Boolean
        If oWindow Is Nothing Then Return False
        If oWindow.ParentWindowset Is Nothing Then Return False
        Dim WindowsetType As String = "Bay"
        Return DetermineOversizedBayBowWidth(oWindow, WindowsetType)
    End Function

    ''' <summary>
    ''' Width-only variant of the bow check.
    ''' </summary>
    Public Shared Function CC_IsOversizedBowWidth(ByVal oWindow As Window) As Boolean
        If oWindow Is Nothing Then Return False
        If oWindow.ParentWindowset Is Nothing Then Return False
        Dim WindowsetType As String = "Bow"
        Return DetermineOversizedBayBowWidth(oWindow, WindowsetType)
    End Function


    ''' <summary>
    ''' The interior door checks match a substring of the parent windowset's Name. A window with no
    ''' windowset is never an interior door.
    ''' </summary>
    Public Shared Function CC_IsInteriorSwingingDoor(ByVal oWindow As Window) As Boolean
        If oWindow Is Nothing Then Return False
        If oWindow.ParentWindowset Is Nothing Then Return False
        If oWindow.ParentWindowset.Name.Contains("Interior Swinging") Then
            Return True
        End If
        Return False
    End Function

    Public Shared Function CC_IsInteriorByPassDoor(ByVal oWindow As Window) As Boolean
        If oWindow Is Nothing Then Return False
        If oWindow.ParentWindowset Is Nothing Then Return False
        If oWindow.ParentWindowset.Name.Contains("Interior By-Pass") Then
            Return True
        End If
        Return False
    End Function

    Public Shared Function CC_IsInteriorBifoldDoor(ByVal oWindow As Window) As Boolean
        If oWindow Is Nothing Then Return False
        If oWindow.ParentWindowset Is Nothing Then Return False
        If oWindow.ParentWindowset.Name.Contains("Interior Bifold") Then
            Return True
        End If
        Return False
    End Function

    Public Shared Function CC_IsInteriorPocketDoor(ByVal oWindow As Window) As Boolean
        If oWindow Is Nothing Then Return False
        If oWindow.ParentWindowset Is Nothing Then Return False
        If oWindow.ParentWindowset.Name.Contains("Interior Pocket") Then
            Return True
        End If
        Return False
    End Function

    Public Shared Function CC_IsInteriorCasedOpening(ByVal oWindow As Window) As Boolean
        If oWindow Is Nothing Then Return False
        If oWindow.ParentWindowset Is Nothing Then Return False
        If oWindow.ParentWindowset.Name.Contains("Interior Cased Opening") Then
            Return True
        End If
        Return False
    End Function
    ''' <summary>
    ''' Matches any windowset name containing Interior. It is therefore True whenever any of the
    ''' specific interior checks above is True, cased openings included.
    ''' </summary>
    Public Shared Function CC_IsInteriorDoor(ByVal oWindow As Window) As Boolean
        If oWindow Is Nothing Then Return False
        If oWindow.ParentWindowset Is Nothing Then Return False
        If oWindow.ParentWindowset.Name.Contains("Interior") Then
            Return True
        End If
        Return False
    End Function
    ''' <summary>
    ''' Allows use of any radius head shapes
    ''' </summary>
    ''' <param name="oWindow"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function CC_IsRadiusHead(ByVal oWindow As Window) As Boolean
        If oWindow Is Nothing Then Return False
        ' Ellipse shapes count as radius heads alongside the radius shapes, in full, half,
        ' three-quarter, quarter, open and right-angled variants. Any shape not listed returns
        ' False.
        Select Case oWindow.Shape
            Case WindowTypes.Radius, WindowTypes.RightAngledOpenRadius, WindowTypes.ThreeQuarterOpenRadius, WindowTypes.HalfOpenRadius, WindowTypes.QuarterOpenRadius, WindowTypes.HalfRadius, WindowTypes.ThreeQuarterRadius, WindowTypes.RightAngledRadius, WindowTypes.Ellipse, WindowTypes.RightAngledOpenEllipse, _
                 WindowTypes.ThreeQuarterOpenEllipse, WindowTypes.HalfOpenEllipse, WindowTypes.QuarterOpenEllipse, WindowTypes.HalfEllipse, WindowTypes.ThreeQuarterEllipse, WindowTypes.RightAngledEllipse
                Return True
        End Select
        Return False
    End Function
    ''' <summary>
    ''' Allows use of any geometric shapes
    ''' </summary>
    ''' <param name="oWindow"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function CC_IsGeometric(ByVal oWindow As Window) As Boolean
        If oWindow Is Nothing Then Return False
        ' This list shares no shape with the radius-head list, so a shape is classed as one or the
        ' other, or neither.
        Select Case oWindow.Shape
            Case WindowTypes.AFrame, WindowTypes.Circle, WindowTypes.Trapezoid, WindowTypes.Triangle, WindowTypes.Diamond, WindowTypes.DoublePentagon, WindowTypes.PentagonOnTheLeft, WindowTypes.PentagonOnTheRight, WindowTypes.DoubleRightAngledCut
                Return True
        End Select
        Return False
    End Function
#End Region

    ''' <summary>
    '''     Is For 4500 series
    ''' </summary>
    ''' <param name="oWindow"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function CC_Is4500(ByVal oWindow As Window) As Boolean
        If oWindow Is Nothing Then Return False
        ' The match is on the exact series name; any other series, or none, returns False.
        Select Case oWindow.SeriesName
            Case "Teutonic Series"
                Return True
        End Select

        Return False
    End Function

    ''' <summary>
    '''     Is For Vista line direct set with insulated panel to allow use of any Shape
    ''' </summary>
    ''' <param name="oWindow"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function CC_IsVistaLuxeDirectSet(ByVal oWindow As Window) As Boolean
        If oWindow Is Nothing Then Return False
        ' Both product checks and the frame answer are read before the windowset test, even when
        ' that test ends the check.
        Dim IsVistaLuxe As Boolean = CC_IsVistaLuxe(oWindow)
        Dim IsComplementary As Boolean = CC_IsComplementaryProducts(oWindow)

        Dim FrameType As String = GetQuestionCurrentBackEndValue(oWindow, "Unit", "Frame Type", True)

        If oWindow.ParentWindowset IsNot Nothing Then
            ' A VistaLuxe unit that is not a complementary product qualifies as direct set in
            ' either of two ways: its windowset's name says Direct Set, or its Frame Type answer
            ' is Direct Set. It still needs a parent windowset, even when only the frame answer
            ' matches.
            If IsVistaLuxe And Not IsComplementary And (oWindow.ParentWindowset.Name.Contains("Direct Set") Or FrameType = "Direct Set") Then
                Return True
            End If
        End If

        Return False
    End Function


    ''' <summary>
    '''     Is For Vista line direct set with insulated panel to allow use of any Shape
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function CC_IsVistaLuxe(ByVal oWindow As Window) As Boolean
        If oWindow Is Nothing Then Return False
        Select Case oWindow.SeriesName
            Case "VistaLuxe Collection"
                Return True
        End Select

        Return False
    End Function

    ''' <summary>
    '''     Is For Vista line direct set with insulated panel to allow use of any Shape
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function CC_IsVistaLuxeAL(ByVal oWindow As Window) As Boolean
        If oWindow Is Nothing Then Return False
        Select Case oWindow.SeriesName
            ' Matches only the AL series name, so a unit is never both VistaLuxe and VistaLuxe AL.
            Case "VistaLuxe Collection AL"
                Return True
        End Select

        Return False
    End Function
    Public Shared Function CC_IsWindquest(ByVal oWindow As Window) As Boolean
        ' Exact series-name match.
        If oWindow Is Nothing Then Return False
        Select Case oWindow.SeriesName
            Case "Windquest Series"
                Return True
        End Select

        Return False
    End Function

    ''' <summary>
    ''' Is used as a check to allow transoms to be attached to any swinging door
    ''' </summary>
    ''' <param name="oWindow"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function CC_IsComplementaryProducts(ByVal oWindow As Window) As Boolean
        If oWindow Is Nothing Then Return False
        Dim oParentWindow As AWindow = oWindow
        While oParentWindow.ParentWindow IsNot Nothing
            oParentWindow = oParentWindow.ParentWindow
        End While
        ' The first test uses the top-level window's windowset tree ID. Only when that fails does
        ' the VistaLuxe fallback apply. The fallback needs an exterior door, or a swinging-door
        ' transom that is not direct set, and then only on dev or test servers for vintages
        ' outside the listed set. On any other server the fallback returns False.
        If oParentWindow.ParentWindowset IsNot Nothing AndAlso IsComplementaryProducts(oParentWindow, oParentWindow.ParentWindowset.TreeID) Then
            Return True
        Else
            If CC_IsVistaLuxe(oParentWindow) Then
                If CC_IsExteriorDoor(oParentWindow) OrElse (CC_IsSwingingDoorTransom(oParentWindow) AndAlso Not CC_IsDirectSet(oParentWindow)) Then
                    'this checking if they are creating a new quote on the test (Cert) or Dev server connected, if so we lock out the transom on dev or test config sites.
                    If CC_IsUserOnDevServer(oParentWindow) Or CC_IsUserOnTestServer(oParentWindow) Then
                        Dim vintage As String = GetQuestionCurrentBackEndValue(oParentWindow, "Unit", "Vintage", True)
                        If Not (vintage = "Pre-#614" Or vintage = "Pre-#315" Or vintage = "#315" Or vintage = "Pre-#1116" Or vintage = "#1116" Or vintage = "Pre-#217" Or vintage = "#217" Or vintage = "Pre-#618" Or vintage = "#618" Or vintage = "#719") Then 'these can only be configured on deployed versions because you cant get an exterior door transom to be configured back
                            Return True
                        End If
                    End If
                End If
            End If
        End If
        Return False
    End Function

    ''' <summary>
    ''' Counterpart of the fallback in CC_IsComplementaryProducts for direct-set swinging-door
    ''' transoms. The two transom branches exclude each other through CC_IsDirectSet, so one transom
    ''' never passes both. The same server and vintage limits apply.
    ''' </summary>
    Public Shared Function CC_IsNonComplementaryUsingComplementarySizing(ByVal oWindow As Window) As Boolean
        If oWindow Is Nothing Then Return False
        Dim oParentWindow As AWindow = oWindow
        While oParentWindow.ParentWindow IsNot Nothing
            oParentWindow = oParentWindow.ParentWindow
        End While
        If CC_IsVistaLuxe(oParentWindow) Then
            If CC_IsSwingingDoorTransom(oParentWindow) AndAlso CC_IsDirectSet(oParentWindow) Then
                'this checking if they are creating a new quote on the test (Cert) or Dev server connected, if so we lock out the transom on dev or test config sites.
                If CC_IsUserOnDevServer(oParentWindow) Or CC_IsUserOnTestServer(oParentWindow) Then
                    Dim vintage As String = GetQuestionCurrentBackEndValue(oParentWindow, "Unit", "Vintage", True)
                    If Not (vintage = "Pre-#614" Or vintage = "Pre-#315" Or vintage = "#315" Or vintage = "Pre-#1116" Or vintage = "#1116" Or vintage = "Pre-#217" Or vintage = "#217" Or vintage = "Pre-#618" Or vintage = "#618" Or vintage = "#719") Then 'these can only be configured on deployed versions because you cant get an exterior door transom to be configured back
                        Return True
                    End If
                End If
            End If
        End If
        Return False
    End Function


    ''' <summary>
    ''' Requires a four-wide sliding door, a Garden-Aire or Ultra model, and a 2 1/4" panel, all
    ''' read from the top-level window.
    ''' </summary>
    Public Shared Function CC_Is4Wide214GAwithMeetingStileBracket(ByVal oWindow As Window) As Boolean
        If oWindow Is Nothing Then Return False
        Dim oParentWindow As AWindow = oWindow
        While Not (oParentWindow.ParentWindow Is Nothing)
            oParentWindow = oParentWindow.ParentWindow
        End While
        Dim Vintage As String = GetQuestionCurrentBackEndValue(oParentWindow, "Unit", "Vintage", True)
        Dim Model As String = GetQuestionCurrentBackEndValue(oParentWindow, "Unit", "Model", True)
        Dim PanelThickness As String = GetQuestionCurrentBackEndValue(oParentWindow, "Unit", "Panel Thickness", True)
        If CC_IsSlidingDoor(oParentWindow) And CC_IsFourWide(oParentWindow) And (Model = "Garden-Aire" Or Model = "Ultra") And PanelThickness = "2 1/4""" Then
            ' Vintages #218 Lock Location and #217 are excluded. For example, an Ultra four-wide
            ' slider at 2 1/4" with vintage #618 returns True, while the same unit at #217 returns
            ' False.
            If Not (Vintage = "#218 Lock Location" Or Vintage = "#217") Then
                Return True
            End If
        End If
        Return False
    End Function

    ''' <summary>
    '''     Is used to determine if the window being worked on has a screen added
    ''' </summary>
    ''' <param name="oWindow"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function CC_IsScreen(ByVal oWindow As Window) As Boolean
        If oWindow Is Nothing Then Return False
        ' The Screen answer is looked up as an attribute with "-" for the remaining arguments.
        ' Only a looked-up string of exactly True counts as having a screen; any other result,
        ' including an empty one, means no screen.
        Dim Screen As String = GetQuestionCurrentBackEndValue(oWindow, "Hardware-Accessories", "Screen", True)
        Dim HasScreen As String = CommonConstants.PK_LookupAttribute(oWindow, "171", Screen, "-", "-")
        If HasScreen = "True" Then
            Return True
        End If
        Return False
    End Function

    ''' <summary>
    ''' Use to check for use of Hoppe Oil Rubbed Bronze and Satin Nickel Handlesets
    ''' </summary>
    ''' <param name="oWindow"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function CC_IsAshleyNorton(ByVal oWindow As Window) As Boolean
        If oWindow IsNot Nothing Then
            ' The list is rebuilt on every call. Contains matches whole names exactly, so a
            ' missing or empty handle answer, or a partial name, returns False.
            Dim HandleTypesForSatinNickel As New List(Of String)
            HandleTypesForSatinNickel.Add("Meridian")
            HandleTypesForSatinNickel.Add("Atlas")
            HandleTypesForSatinNickel.Add("Apollo")
            HandleTypesForSatinNickel.Add("Colonial")
            HandleTypesForSatinNickel.Add("Churchill")
            HandleTypesForSatinNickel.Add("Hampton")
            HandleTypesForSatinNickel.Add("Bauhaus")
            HandleTypesForSatinNickel.Add("Chester")

            Dim HandleType As String = GetQuestionCurrentBackEndValue(oWindow, "Hardware-Accessories", "Door Handle Type", True)

            If (HandleTypesForSatinNickel.Contains(HandleType)) Then
                Return True
            End If
        End If

        Return False
    End Function

    Public Shared Function CC_IsBaldwin(ByVal oWindow As Window) As Boolean
        If oWindow Is Nothing Then Return False

        Dim HandleType As String = GetQuestionCurrentBackEndValue(oWindow, "Hardware-Accessories", "Door Handle Type", True)

        ' Exact match against the eight handle names that count as Baldwin; any other answer
        ' returns False.
        Select Case HandleType
            Case "Boulder", "Cody", "Concord", "Lakeshore", "Santa Monica", "Kensington", "Bristol", "Richland"
                Return True
        End Select

        Return False
    End Function

    Public Shared Function CC_IsBaldwinHandleUpgrade(ByVal oWindow As Window) As Boolean
        If oWindow Is Nothing Then Return False

        Dim HandleType As String = GetQuestionCurrentBackEndValue(oWindow, "Hardware-Accessories", "Door Handle Type", True)

        ' These three names are a subset of the CC_IsBaldwin list, so an upgrade handle always
        ' also counts as Baldwin.
        Select Case HandleType
            Case "Kensington", "Bristol", "Richland"
                Return True
        End Select

        Return False
    End Function

    Public Shared Function CC_IsBaldwinFinishUpgrade(ByVal oWindow As Window) As Boolean
        If oWindow Is Nothing Then Return False
        Dim HandleFinish As String = GetQuestionCurrentBackEndValue(oWindow, "Hardware-Accessories", "Hardware Color", True)
        ' Both conditions are needed: a Baldwin handle and one of the five listed finishes. For
        ' example, Boulder in Rustic Umber returns True, while Boulder in a finish not listed
        ' returns False.
        If CC_IsBaldwin(oWindow) And (HandleFinish = "Rustic Umber" Or HandleFinish = "Satin Nickel - PVD" Or HandleFinish = "Bright Brass - PVD" Or HandleFinish = "Smoky Gray (Distressed)" Or HandleFinish = "Satin Brass - PVD") Then
            Return True
        End If

        Return False
    End Function

    Public Shared Function CC_IsHoppeDirectShip(ByVal oWindow As Window) As Boolean
        ' OrElse stops at the first Nothing, so each later property in the chain is read only
        ' after the earlier ones exist. An empty header string also returns False before any
        ' parsing.
        If oWindow Is Nothing OrElse oWindow.LibraryObject Is Nothing OrElse oWindow.LibraryObject.Quote Is Nothing OrElse oWindow.LibraryObject.Quote.QuoteHeader Is Nothing OrElse oWindow.LibraryObject.Quote.QuoteHeader.QuoteHeaderXML Is Nothing OrElse oWindow.LibraryObject.Quote.QuoteHeader.QuoteHeaderXML = "" Then Return False
        Try
            Dim QuoteHeader As XmlNode
            Dim QuoteHeaderXmlDoc As New XmlDocument
            QuoteHeaderXmlDoc.LoadXml(oWindow.LibraryObject.Quote.QuoteHeader.QuoteHeaderXML)
            ' The XPath selects the Value attribute of the Configurable55 element, so the node's
            ' InnerText is that attribute's value.
            QuoteHeader = QuoteHeaderXmlDoc.SelectSingleNode("/QuoteHeaderXML/QuoteHeaderData/QuoteHeader/Configurable55/@Value")
            ' Only the exact text True enables direct ship. A missing attribute, any other value,
            ' or XML that fails to load (which lands in the Catch) returns False.
            If QuoteHeader IsNot Nothing AndAlso QuoteHeader.InnerText = "True" Then
                Return True
            End If
        Catch ex As Exception

        End Try
        Return False
    End Function


End Class
