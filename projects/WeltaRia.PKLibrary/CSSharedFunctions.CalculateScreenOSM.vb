' Computes one screen dimension for a window or door unit: screen width, height, cross bar
' location, swinging or sliding screen size, or head offset, selected by strReturnWidthOrHeight.
' CalculateScreenOSM first reads the unit's configuration answers and series name. A stand-alone
' component-parts screen is sized from the window itself; every other unit goes through one chain
' of CC_Is... unit-type tests, and the first match sets the sizes. Most branches subtract fixed
' deductions from the opening (window size less the floor sill offset) or add allowances to glass
' sub-assembly or sash sizes. For stand-alone screens an "XBar" request then derives the cross bar
' from the computed height or width, and the final If chain returns the requested value.
Option Explicit On

Imports System.ComponentModel
Imports WeltaRia
Imports ZALDETIA.YroubaLibrary
Imports ZALDETIA.Gensym2Library
Imports System.Web.UI.WebControls
Imports System.Data.SqlClient
Imports System.Data.Common
Imports System.Math
Imports ZALDETIA.YroubaRiftV2.BillOfMaterials

Partial Public Class CSSharedFunctions
    Inherits VSAPKLibrary

#Region "Window FAA questions/Auditing Functions"
    ''' <summary>
    ''' This function will calculate the window's OSM
    ''' </summary>
    ''' <param name="oWindow">The window</param>
    ''' <returns>Returns the OSM as a single</returns>
    Private Shared Function CalculateScreenOSM(ByVal oWindow As WeltaRia.Window, ByVal strReturnWidthOrHeight As String) As Single
        ' Receives the pricing return code from each LookupDimAttr call in the pleated screen
        ' pocket lookups; nothing in this function reads it afterwards.
        Dim pricingRtnCode As WeltaRia.Data.PricingReturnCodes

        ' Width, height and cross bar results start at 9999999. A unit type, series or model that
        ' no branch handles therefore returns this out-of-range size instead of zero. Each branch
        ' overwrites only the values it knows, so a branch that sets width and height but no cross
        ' bar still returns the sentinel for an "XBar" request.
        Dim sngReturnWidth As Single = 9999999
        Dim sngReturnHeight As Single = 9999999
        Dim sngReturnXBarLoc As Single = 9999999
        ' Head offset starts at zero and is set in only one place, the radius-head crank-out
        ' casement without an electronic operator, so every other unit returns 0 for a "Head
        ' Offset" request.
        Dim sngReturnHeadOffset As Single = 0
        ' Swinging and sliding screen sizes use a smaller 999 sentinel. Push-out and exterior door
        ' branches fill the swinging values, and only the exterior door branch fills the sliding
        ' width.
        Dim sngReturnSwingingScreenWidth As Single = 999
        Dim sngReturnSwingingScreenHeight As Single = 999
        Dim sngReturnSlidingScreenWidth As Single = 999
        Dim sngReturnSlidingScreenHeight As Single = 999
        ' One flag per series, set further down by exact comparison with oWindow.SeriesName.
        ' Because every flag tests the same property against a different literal, at most one can
        ' be true; a name spelled or cased differently leaves all of them False.
        Dim blnIsHeritageSeries As Boolean = False
        Dim blnIsClassicSeries As Boolean = False
        Dim blnIsUltraSeries As Boolean = False
        Dim blnIsLatitudeSeries As Boolean = False
        Dim blnIsWindquestSeries As Boolean = False
        Dim blnIsForgentSeries As Boolean = False
        Dim blnIsTeutonicSeries As Boolean = False
        Dim blnIsVistaLuxeSeries As Boolean = False
        Dim blnOnDev As Boolean = CC_IsUserOnDevServer(oWindow)
        Dim sngFloorSillOffset As Single
        Dim strModel As String
        Dim strScreenType As String
        Dim strSubProduct As String
        Dim strController As String
        Dim strColor As String
        Dim strSeries As String
        Dim strSashMaterial As String
        Dim strVintage As String
        Dim strScreenHardware As String
        Dim strCrossBarLoc As String
        Dim strComponentSeries As String
        Dim strComponentDesign As String
        Dim strSpecialXBarLoc As String
        Dim blnIsRadius As Boolean
        ' Declared As Object to hold the result of CC_IsStandAloneComponentPartsScreen. It is
        ' compared with = True and <> True and later used directly in an AndAlso test, so each of
        ' those uses converts it to Boolean.
        Dim objIsStandAloneScreen As Object
        Dim sngOSMWidth As Single
        Dim sngOSMHeight As Single
        ' Custom cross bar position for stand-alone screens. It keeps the 9999999 sentinel unless
        ' a custom location is chosen and accepted in the cross bar section near the end.
        Dim sngSpecialXBarLoc As Single = 9999999
        Dim strSubProductName As String
        ' Signed edge adjustments used only by the folding and multi-slide branch. Both are zero
        ' or negative, and the screen width there is the opening width plus both, so -1.0625 on
        ' each side shrinks the width by 2.125.
        Dim sngXMinus As Single
        Dim sngXPlus As Single

        ' The floor sill offset comes from the shared CustomValue routine and is removed from the
        ' height only here. Branches that work from sngOSMHeight already exclude it; branches that
        ' use oWindow.Height or oWindow.Width directly do not.
        sngFloorSillOffset = CustomValue("ReturnFloorSillOffset", oWindow.ParentCommon, oWindow)
        sngOSMWidth = oWindow.Width
        ' Example: a window 36 wide and 60 high with an offset of 1.5 gives an opening of 36 by
        ' 58.5. The branches below subtract their fixed deductions from these two values.
        sngOSMHeight = oWindow.Height - sngFloorSillOffset
        ' All answers are read once, up front, by question group and question name. The branches
        ' then compare these back-end strings literally or with Contains, so a changed answer
        ' value in the configuration data sends a unit to a different branch or to none.
        strModel = GetQuestionCurrentBackEndValue(oWindow, "Unit", "Model")
        strScreenType = GetQuestionCurrentBackEndValue(oWindow, "Hardware-Accessories", "Screen")
        strScreenHardware = GetQuestionCurrentBackEndValue(oWindow, "Hardware-Accessories", "Retractable Screen with Recessed Head Location")
        strColor = GetQuestionCurrentBackEndValue(oWindow, "Species-Finish-Color", "Screen Color")
        strSubProduct = GetQuestionCurrentBackEndValue(oWindow, "Hardware-Accessories", "Ultra Screen")
        strController = GetQuestionCurrentBackEndValue(oWindow, "Hardware-Accessories", "Window Hardware")
        strSeries = GetQuestionCurrentBackEndValue(oWindow, "Unit", "Production")
        strVintage = GetQuestionCurrentBackEndValue(oWindow, "Unit", "Vintage")
        strCrossBarLoc = GetQuestionCurrentBackEndValue(oWindow, "Component Parts", "Cross Bar Location")
        strComponentSeries = GetQuestionCurrentBackEndValue(oWindow, "Component Parts", "Component Series")
        strComponentDesign = GetQuestionCurrentBackEndValue(oWindow, "Component Parts", "Component Product")
        ' This early read of the special cross bar location is replaced in the stand-alone cross
        ' bar section, which reads the question's current string value again before parsing it.
        strSpecialXBarLoc = GetQuestionCurrentBackEndValue(oWindow, "Component Parts", "Special Cross Bar Location")

        ' for component window parts we return the orignial dismensions of the component window part
        strSubProductName = CustomString("ReturnWindowProductName", Nothing, oWindow)


        ' Exact, case-sensitive comparisons. Each flag is set only when the series name equals its
        ' literal, and nothing here resets a flag once it is True.
        If oWindow.SeriesName = "Heritage Series" Then blnIsHeritageSeries = True
        If oWindow.SeriesName = "Classic Series" Then blnIsClassicSeries = True
        If oWindow.SeriesName = "Ultra Series" Then blnIsUltraSeries = True
        If oWindow.SeriesName = "Latitude Series" Then blnIsLatitudeSeries = True
        If oWindow.SeriesName = "Windquest Series" Then blnIsWindquestSeries = True
        If oWindow.SeriesName = "Forgent Series" Then blnIsForgentSeries = True
        If oWindow.SeriesName = "Teutonic Series" Then blnIsTeutonicSeries = True
        If oWindow.SeriesName = "VistaLuxe Collection" Then blnIsVistaLuxeSeries = True
        ' Radius-head status is read once here. Only the casement and French casement crank-out
        ' branches use it, to choose between two height deductions.
        blnIsRadius = CC_IsRadiusHead(oWindow)
        ' A stand-alone component-parts screen is sized from the window itself rather than from a
        ' parent unit. Its width and height pass through unchanged, except for the push-out
        ' swinging design handled just below.
        objIsStandAloneScreen = CC_IsStandAloneComponentPartsScreen(oWindow)
        If objIsStandAloneScreen = True Then
            sngReturnWidth = oWindow.Width
            sngReturnHeight = oWindow.Height
            ' For the push-out swinging design the window size becomes the swinging screen size,
            ' and the returned screen is 2.1875 smaller on each axis. A 30 by 48 part gives a
            ' swinging screen of 30 by 48 and a screen of 27.8125 by 45.8125.
            If strComponentDesign.Contains("Push Out Swinging") Then
                sngReturnSwingingScreenWidth = oWindow.Width
                sngReturnSwingingScreenHeight = oWindow.Height
                sngReturnWidth = sngReturnSwingingScreenWidth - 2.1875
                sngReturnHeight = sngReturnSwingingScreenHeight - 2.1875
            End If
        End If
        ' Every other unit goes through one If/ElseIf chain of unit-type tests. The first CC_Is...
        ' test that returns True owns the calculation, so the order of these tests decides the
        ' result for a unit that matches more than one. A unit that matches none keeps the
        ' sentinels.
        If objIsStandAloneScreen <> True Then
            ' Tilt-turn units branch on the construction type answer first. The model answer is
            ' checked only when the construction matches none of the three listed values, so a
            ' basic, finished or flush unit never reaches the model-based sizing.
            If CC_IsTiltTurn(oWindow) = True Then
                Dim strConstruction As String = GetQuestionCurrentBackEndValue(oWindow, "Unit", "Construction Type")
                If strConstruction = "Basic Frame" Then
                    ' Basic frame example: an opening of 40 by 50 gives a screen of 33.875 by
                    ' 44.75.
                    sngReturnWidth = sngOSMWidth - 6.125
                    sngReturnHeight = sngOSMHeight - 5.25
                ElseIf strConstruction = "Finished Frame" Then
                    ' Finished frame sizes come from the first glass sub-assembly rather than from
                    ' the opening. If GetGlassSubAssemblies returns an empty list, width and
                    ' height keep their sentinels. Example: a 30 by 40 sash gives 32.5 by 43.375.
                    Dim sgaList As WindowList = GetGlassSubAssemblies(oWindow)
                    If sgaList.Count > 0 Then
                        Dim sashWidth As Single = sgaList(0).Width
                        Dim sashHeight As Single = sgaList(0).Height
                        sngReturnWidth = sashWidth + 2.5
                        sngReturnHeight = sashHeight + 3.375
                    End If
                ElseIf strConstruction = "Flush Unit" Then
                    ' Flush units handle only the two exact screen type answers shown; any other
                    ' screen answer leaves the sentinels.
                    If strScreenType = "Screen" Then
                        sngReturnWidth = sngOSMWidth - 2.375
                        sngReturnHeight = sngOSMHeight - 2.375
                    ElseIf strScreenType = "Retractable Screen" Then
                        sngReturnWidth = sngOSMWidth - 2.4375
                        sngReturnHeight = sngOSMHeight - 2.375
                    End If
                ElseIf strModel = "North American with Fin (3 1/4"") (82.5mm)" Or strModel = "North American No Fin (3 1/4"") (82.5mm)" Then
                    Dim sgaList As WindowList = GetGlassSubAssemblies(oWindow)
                    If sgaList.Count > 0 Then
                        Dim sashWidth As Single = sgaList(0).Width
                        Dim sashHeight As Single = sgaList(0).Height
                        If strScreenType = "Screen" Then
                            sngReturnWidth = sashWidth + 2.625
                            sngReturnHeight = sashHeight + 2.125
                        ElseIf strScreenType = "Retractable Screen" Then
                            sngReturnWidth = sashWidth + 6.536
                            sngReturnHeight = sashHeight + 6.536
                        End If
                    End If
                ElseIf strModel = "European No Fin (2 3/8"") (60mm)" Then
                    ' This model differs from the branch above only in the retractable height
                    ' allowance, 5.57 instead of 6.536, so a sash 40 high gives 45.57.
                    Dim sgaList As WindowList = GetGlassSubAssemblies(oWindow)
                    If sgaList.Count > 0 Then
                        Dim sashWidth As Single = sgaList(0).Width
                        Dim sashHeight As Single = sgaList(0).Height
                        If strScreenType = "Screen" Then
                            sngReturnWidth = sashWidth + 2.625
                            sngReturnHeight = sashHeight + 2.125
                        ElseIf strScreenType = "Retractable Screen" Then
                            sngReturnWidth = sashWidth + 6.536
                            sngReturnHeight = sashHeight + 5.57
                        End If
                    End If
                End If
            ElseIf CC_IsTiltSlideDoor(oWindow) = True Then

                ' Only a retractable screen is sized here, and it covers half the opening width.
                ' An opening 100 wide and 80 high gives 100 / 2 - 0.7 = 49.3 by 78.1875. Other
                ' screen types leave the sentinels.
                If strScreenType = "Retractable Screen" Then
                    sngReturnWidth = sngOSMWidth / 2 - 0.7
                    sngReturnHeight = sngOSMHeight - 1.8125
                End If
            ElseIf CC_IsInswingCasement(oWindow) = True Then
                ' Inswing casements use the same deductions for every series, model and screen
                ' type. An opening of 36 by 58.5 gives 34.25 by 56.859375.
                sngReturnWidth = sngOSMWidth - 1.75
                sngReturnHeight = sngOSMHeight - 1.640625
            ElseIf CC_IsInswingFrenchCasement(oWindow) = True Then
                ' Same deductions as the inswing casement branch above, reached only when that
                ' earlier test returned False.
                sngReturnWidth = sngOSMWidth - 1.75
                sngReturnHeight = sngOSMHeight - 1.640625
            ElseIf CC_IsFrenchCasement(oWindow) = True Then
                ' French casements split on whether the screen answer contains Retractable. Fixed
                ' screens are sized by series and model below, retractable ones in the Else part,
                ' and a series or model not listed keeps the sentinels.
                If Not strScreenType.Contains("Retractable") Then
                    If blnIsUltraSeries = True Then
                        If strModel = "Crank Out" Then
                            ' The crank-out width deduction is fixed, while the height deduction
                            ' depends on the radius head. An opening of 60 by 58.5 gives width
                            ' 56.5 and height 53.4375 for a flat head or 54.09375 for a radius
                            ' head.
                            sngReturnWidth = sngOSMWidth - 3.5
                            If blnIsRadius = False Then
                                sngReturnHeight = sngOSMHeight - 5.0625
                            ElseIf blnIsRadius = True Then
                                sngReturnHeight = sngOSMHeight - 4.40625
                            End If
                        ElseIf strModel = "EP Crank Out" Then
                            ' This model takes 0.625 more off the width than the plain crank-out.
                            ' Its radius-head height deduction is the larger of the two here.
                            sngReturnWidth = sngOSMWidth - 4.125
                            If blnIsRadius = False Then
                                sngReturnHeight = sngOSMHeight - 4.71875
                            ElseIf blnIsRadius = True Then
                                sngReturnHeight = sngOSMHeight - 5.0625
                            End If
                        ElseIf strModel = "Push Out" Or strModel = "EP Push Out" Then
                            ' Push-out French casements size two leaves, so the swinging screen is
                            ' half the opening width less 1.484375, and the returned screen is
                            ' 2.1875 smaller again. An opening 60 wide gives a swinging width of
                            ' 28.515625 and a screen width of 26.328125.
                            sngReturnSwingingScreenWidth = sngOSMWidth / 2 - 1.484375
                            sngReturnSwingingScreenHeight = sngOSMHeight - 3.6875
                            sngReturnWidth = sngReturnSwingingScreenWidth - 2.1875
                            sngReturnHeight = sngReturnSwingingScreenHeight - 2.1875

                        End If

                    ElseIf blnIsHeritageSeries = True Or blnIsClassicSeries = True Then
                        ' Either of two series flags enters this branch, and both share one set of
                        ' deductions.
                        If strModel = "Crank Out" Then
                            ' Example: an opening 60 by 58.5 gives width 56.0625 and height
                            ' 53.8125 for a flat head or 53.875 for a radius head.
                            sngReturnWidth = sngOSMWidth - 3.9375
                            If blnIsRadius = False Then
                                sngReturnHeight = sngOSMHeight - 4.6875
                            ElseIf blnIsRadius = True Then
                                sngReturnHeight = sngOSMHeight - 4.625
                            End If
                        ElseIf strModel = "Push Out" Then
                            ' Same half-width push-out scheme as above, with 1.421875 per leaf and
                            ' 3.3125 off the height. An opening 60 wide gives a swinging width of
                            ' 28.578125 and a screen width of 26.390625.
                            sngReturnSwingingScreenWidth = sngOSMWidth / 2 - 1.421875
                            sngReturnSwingingScreenHeight = sngOSMHeight - 3.3125
                            sngReturnWidth = sngReturnSwingingScreenWidth - 2.1875
                            sngReturnHeight = sngReturnSwingingScreenHeight - 2.1875
                        ElseIf strModel = "Push Out" Then
                            sngReturnWidth = sngOSMWidth / 2 - 1.65625
                            sngReturnHeight = sngOSMHeight - 3.25
                        End If
                    End If
                Else
                    ' Retractable French casements use the full opening width, not half of it as
                    ' the push-out swinging case does. Both push-out model answers share this
                    ' formula in this series.
                    If blnIsUltraSeries = True And (strModel = "Push Out" Or strModel = "EP Push Out") Then
                        sngReturnWidth = sngOSMWidth - 2.25
                        ' The vintage answer picks the height deduction: the listed code or an
                        ' empty answer takes 3.4375, any other vintage 2.875.
                        If strVintage = "#1219" Or strVintage = "" Then
                            sngReturnHeight = sngOSMHeight - 3.4375
                        Else
                            sngReturnHeight = sngOSMHeight - 2.875
                        End If
                    ElseIf (blnIsHeritageSeries = True Or blnIsClassicSeries = True) And strModel = "Push Out" Then
                        ' In the other two series the deductions are fixed: an opening of 60 by
                        ' 58.5 gives 57.875 by 56.
                        sngReturnWidth = sngOSMWidth - 2.125
                        sngReturnHeight = sngOSMHeight - 2.5
                    End If
                    ' When the recessed-head hardware answer is exactly Yes, 1.4375 is added to
                    ' the height set above. It runs after the series test, so it is applied
                    ' whether or not that test matched.
                    If strScreenHardware = "Yes" Then sngReturnHeight = sngReturnHeight + 1.4375
                End If
            ElseIf CC_IsCasement(oWindow) = True Or CC_IsAwning(oWindow) = True Or CC_IsCasementBow(oWindow) = True Or CC_IsCasementBay(oWindow) = True Then
                If Not strScreenType.Contains("Retractable") Then
                    If blnIsUltraSeries = True Then
                        ' Each crank-out model appears twice, without and with an electronic
                        ' operator in the hardware answer. The operator versions use a 5.625
                        ' height deduction and ignore the radius head.
                        If strModel = "Crank Out" And Not strController.Contains("Electronic Operator") Then
                            ' Example: an opening of 30 by 50 gives 26.5 by 44.9375 for a flat
                            ' head or 45.59375 for a radius head.
                            sngReturnWidth = sngOSMWidth - 3.5
                            If blnIsRadius = False Then
                                sngReturnHeight = sngOSMHeight - 5.0625
                            Else
                                sngReturnHeight = sngOSMHeight - 4.40625
                                ' This is the only place a non-zero head offset is set, so a "Head
                                ' Offset" request returns 1.59375 only for a radius-head crank-out
                                ' of this series without an electronic operator.
                                sngReturnHeadOffset = 1.59375
                            End If
                        ElseIf strModel = "EP Crank Out" And Not strController.Contains("Electronic Operator") Then
                            ' Example: an opening of 30 by 50 gives 25.875 by 44.9375 for a flat
                            ' head or 45.28125 for a radius head.
                            sngReturnWidth = sngOSMWidth - 4.125
                            If blnIsRadius = False Then
                                sngReturnHeight = sngOSMHeight - 5.0625
                            ElseIf blnIsRadius = True Then
                                sngReturnHeight = sngOSMHeight - 4.71875
                            End If
                        ElseIf strModel = "XL Crank Out" And Not strController.Contains("Electronic Operator") Then
                            ' This model has no radius-head case; an opening of 30 by 50 gives
                            ' 25.5 by 44.5625.
                            sngReturnWidth = sngOSMWidth - 4.5
                            sngReturnHeight = sngOSMHeight - 5.4375
                        ElseIf strModel = "Crank Out" And strController.Contains("Electronic Operator") Then
                            ' With an electronic operator the three crank-out models keep their
                            ' own width deductions but share one height deduction: 50 high gives
                            ' 44.375.
                            sngReturnWidth = sngOSMWidth - 3.5
                            sngReturnHeight = sngOSMHeight - 5.625
                        ElseIf strModel = "EP Crank Out" And strController.Contains("Electronic Operator") Then
                            sngReturnWidth = sngOSMWidth - 4.125
                            sngReturnHeight = sngOSMHeight - 5.625
                        ElseIf strModel = "XL Crank Out" And strController.Contains("Electronic Operator") Then
                            sngReturnWidth = sngOSMWidth - 4.5
                            sngReturnHeight = sngOSMHeight - 5.625
                        ElseIf strModel = "Push Out" Then
                            ' Single-leaf push-out: the swinging screen is the opening less fixed
                            ' amounts, and the screen is 2.1875 less again. An opening of 30 by 50
                            ' gives a swinging screen of 26.9375 by 46.3125 and a screen of 24.75
                            ' by 44.125.
                            sngReturnSwingingScreenWidth = sngOSMWidth - 3.0625
                            sngReturnSwingingScreenHeight = sngOSMHeight - 3.6875
                            sngReturnWidth = sngReturnSwingingScreenWidth - 2.1875
                            sngReturnHeight = sngReturnSwingingScreenHeight - 2.1875
                        ElseIf strModel = "EP Push Out" Then
                            ' Example: an opening of 30 by 50 gives a swinging screen of 26.3125
                            ' by 46.375 and a screen of 24.125 by 44.1875.
                            sngReturnSwingingScreenWidth = sngOSMWidth - 3.6875
                            sngReturnSwingingScreenHeight = sngOSMHeight - 3.625
                            sngReturnWidth = sngReturnSwingingScreenWidth - 2.1875
                            sngReturnHeight = sngReturnSwingingScreenHeight - 2.1875
                        End If
                    ElseIf blnIsHeritageSeries = True Or blnIsClassicSeries = True Then
                        ' Example: an opening of 30 by 50 gives 26.0625 wide and 45.3125 high for
                        ' a flat head or 45.375 for a radius head.
                        If strModel = "Crank Out" And Not strController.Contains("Electronic Operator") Then
                            sngReturnWidth = sngOSMWidth - 3.9375
                            If blnIsRadius = False Then
                                sngReturnHeight = sngOSMHeight - 4.6875
                            ElseIf blnIsRadius = True Then
                                sngReturnHeight = sngOSMHeight - 4.625
                            End If
                        ElseIf strModel = "Crank Out" And strController.Contains("Electronic Operator") Then
                            ' With an electronic operator the height deduction is 5.25, so 50 high
                            ' gives 44.75.
                            sngReturnWidth = sngOSMWidth - 3.9375
                            sngReturnHeight = sngOSMHeight - 5.25
                        ElseIf strModel = "Push Out" Then
                            ' Example: an opening of 30 by 50 gives a swinging screen of 27.0625
                            ' by 46.6875 and a screen of 24.875 by 44.5.
                            sngReturnSwingingScreenWidth = sngOSMWidth - 2.9375
                            sngReturnSwingingScreenHeight = sngOSMHeight - 3.3125
                            sngReturnWidth = sngReturnSwingingScreenWidth - 2.1875
                            sngReturnHeight = sngReturnSwingingScreenHeight - 2.1875
                        End If
                    ElseIf blnIsLatitudeSeries = True Then
                        ' Adding 0.5 and then subtracting 4.625 nets a 4.125 deduction on each
                        ' axis, so an opening of 30 by 40 gives 25.875 by 35.875.
                        sngReturnWidth = sngOSMWidth + 0.5 - 4.625
                        sngReturnHeight = sngOSMHeight + 0.5 - 4.625
                    ElseIf blnIsWindquestSeries = True Then
                        ' This nets a 4.75 deduction on each axis, so 30 by 40 gives 25.25 by
                        ' 35.25.
                        sngReturnWidth = sngOSMWidth + 0.5 - 5.25
                        sngReturnHeight = sngOSMHeight + 0.5 - 5.25
                    ElseIf blnIsForgentSeries = True Then
                        ' Two-character codes describe the neighbouring mulls. strVent holds the
                        ' left and right sides and strSword the top and bottom. Each character is
                        ' N by default and becomes P when that side has a mull whose selected
                        ' option is the narrow mull post, so each code ends as NN, NP, PN or PP.
                        Dim strVent As String = "NN"
                        Dim strSword As String = "NN"
                        ' Each side is checked step by step: the side's mull list must exist and
                        ' be non-empty, the single mull for that side must exist, be a plain mull
                        ' type and have a selected option whose text matches exactly. Failing any
                        ' step leaves that side as N.
                        If Not oWindow.LeftMulls Is Nothing AndAlso oWindow.LeftMulls.Count > 0 Then
                            If Not oWindow.LeftMull Is Nothing Then
                                If oWindow.LeftMull.MullType = MullTypes.Mull Then
                                    If Not oWindow.LeftMull.SelectedMullOption Is Nothing Then
                                        If oWindow.LeftMull.SelectedMullOption.ToString = "Narrow (Mull Post)" Then
                                            ' Replaces only the first character and keeps the
                                            ' second, which at this point is still N.
                                            strVent = "P" + Right(strVent, 1)
                                        End If
                                    End If
                                End If
                            End If
                        End If
                        If Not oWindow.RightMulls Is Nothing AndAlso oWindow.RightMulls.Count > 0 Then
                            If Not oWindow.RightMull Is Nothing Then
                                If oWindow.RightMull.MullType = MullTypes.Mull Then
                                    If Not oWindow.RightMull.SelectedMullOption Is Nothing Then
                                        If oWindow.RightMull.SelectedMullOption.ToString = "Narrow (Mull Post)" Then
                                            ' Replaces only the second character, so a unit with
                                            ' narrow posts on both sides ends as PP.
                                            strVent = Left(strVent, 1) + "P"
                                        End If
                                    End If
                                End If
                            End If
                        End If
                        ' Top and bottom mulls build strSword the same way, and strSword drives
                        ' the height deduction below.
                        If Not oWindow.TopMulls Is Nothing AndAlso oWindow.TopMulls.Count > 0 Then
                            If Not oWindow.TopMull Is Nothing Then
                                If oWindow.TopMull.MullType = MullTypes.Mull Then
                                    If Not oWindow.TopMull.SelectedMullOption Is Nothing Then
                                        If oWindow.TopMull.SelectedMullOption.ToString = "Narrow (Mull Post)" Then
                                            strSword = "P" + Right(strSword, 1)
                                        End If
                                    End If
                                End If
                            End If
                        End If
                        If Not oWindow.BottomMulls Is Nothing AndAlso oWindow.BottomMulls.Count > 0 Then
                            If Not oWindow.BottomMull Is Nothing Then
                                If oWindow.BottomMull.MullType = MullTypes.Mull Then
                                    If Not oWindow.BottomMull.SelectedMullOption Is Nothing Then
                                        If oWindow.BottomMull.SelectedMullOption.ToString = "Narrow (Mull Post)" Then
                                            strSword = Left(strSword, 1) + "P"
                                        End If
                                    End If
                                End If
                            End If
                        End If
                        ' For this model the deductions shrink as more sides have narrow posts.
                        ' With an opening 36 wide, NN gives 30.625, NP or PN gives 30.875 and PP
                        ' gives 31.125. The height follows the same pattern from strSword.
                        If strModel = "Glastra" Then
                            If strVent = "NN" Then
                                sngReturnWidth = sngOSMWidth - 5.375
                            ElseIf strVent = "NP" Or strVent = "PN" Then
                                sngReturnWidth = sngOSMWidth - 5.125
                            Else
                                sngReturnWidth = sngOSMWidth - 4.875
                            End If
                            If strSword = "NN" Then
                                sngReturnHeight = sngOSMHeight - 5.3125
                            ElseIf strSword = "NP" Or strSword = "PN" Then
                                sngReturnHeight = sngOSMHeight - 5.0625
                            Else
                                sngReturnHeight = sngOSMHeight - 4.8125
                            End If
                        Else
                            ' Other models in this series use smaller deductions on the same
                            ' scheme: an opening 36 wide gives 31.625, 31.90625 or 32.15625 for
                            ' none, one or two narrow posts.
                            If strVent = "NN" Then
                                sngReturnWidth = sngOSMWidth - 4.375
                            ElseIf strVent = "NP" Or strVent = "PN" Then
                                sngReturnWidth = sngOSMWidth - 4.09375
                            Else
                                sngReturnWidth = sngOSMWidth - 3.84375
                            End If
                            ' Height example: an opening 50 high gives 45.3125, 45.59375 or
                            ' 45.84375 for none, one or two narrow posts at top and bottom.
                            If strSword = "NN" Then
                                sngReturnHeight = sngOSMHeight - 4.6875
                            ElseIf strSword = "NP" Or strSword = "PN" Then
                                sngReturnHeight = sngOSMHeight - 4.40625
                            Else
                                sngReturnHeight = sngOSMHeight - 4.15625
                            End If
                        End If
                    ElseIf blnIsVistaLuxeSeries = True Then
                        ' The width deduction is the same with or without an electronic operator;
                        ' only the height deduction changes, 4.359375 against 3.671875.
                        If strController.Contains("Electronic Operator") Then
                            sngReturnWidth = sngOSMWidth - 3.234375
                            sngReturnHeight = sngOSMHeight - 4.359375
                        Else
                            sngReturnWidth = sngOSMWidth - 3.234375
                            sngReturnHeight = sngOSMHeight - 3.671875
                        End If
                    End If
                Else
                    ' Retractable screens in the casement family are sized by series and model.
                    ' Here the electronic operator answer changes only the height, and only for
                    ' the crank-out models.
                    If blnIsUltraSeries = True And strModel = "Push Out" Then
                        sngReturnWidth = sngOSMWidth - 2.25
                        If strVintage = "#1219" Or strVintage = "" Then
                            sngReturnHeight = sngOSMHeight - 3.4375
                        Else
                            sngReturnHeight = sngOSMHeight - 2.875
                        End If
                    ElseIf blnIsUltraSeries = True And strModel = "EP Push Out" Then
                        ' This model takes 0.625 more off the width than the plain push-out, with
                        ' the same vintage-based height rule.
                        sngReturnWidth = sngOSMWidth - 2.875
                        If strVintage = "#1219" Or strVintage = "" Then
                            sngReturnHeight = sngOSMHeight - 3.4375
                            ' An awning product with multi-point hardware in this vintage range
                            ' overrides the height just set, deducting 3.15625 instead of 3.4375.
                            ' The product name comes from the CustomString call near the top.
                            If strSubProductName = "Awnings" And strController.Contains("Multi-Point") Then
                                sngReturnHeight = sngOSMHeight - 3.15625
                            End If
                        Else
                            sngReturnHeight = sngOSMHeight - 2.875
                        End If
                    ElseIf (blnIsHeritageSeries = True Or blnIsClassicSeries = True) And strModel = "Push Out" Then
                        sngReturnWidth = sngOSMWidth - 2.125
                        sngReturnHeight = sngOSMHeight - 2.5
                    ElseIf blnIsUltraSeries = True And strModel = "Crank Out" Then
                        ' Crank-out retractable example: an opening of 30 by 50 gives width
                        ' 26.1875 and height 45.90625 without an operator or 45.109375 with one.
                        sngReturnWidth = sngOSMWidth - 3.8125
                        If Not strController.Contains("Electronic Operator") Then
                            sngReturnHeight = sngOSMHeight - 4.09375
                        Else
                            sngReturnHeight = sngOSMHeight - 4.890625
                        End If
                    ElseIf blnIsUltraSeries = True And strModel = "EP Crank Out" Then
                        ' Same height rule as the crank-out above, with 0.625 more taken off the
                        ' width.
                        sngReturnWidth = sngOSMWidth - 4.4375
                        If Not strController.Contains("Electronic Operator") Then
                            sngReturnHeight = sngOSMHeight - 4.09375
                        Else
                            sngReturnHeight = sngOSMHeight - 4.890625
                        End If
                    ElseIf blnIsUltraSeries = True And strModel = "XL Crank Out" Then
                        ' This model ignores the operator answer; an opening of 30 by 50 gives
                        ' 25.1875 by 45.53125.
                        sngReturnWidth = sngOSMWidth - 4.8125
                        sngReturnHeight = sngOSMHeight - 4.46875
                    ElseIf (blnIsHeritageSeries = True Or blnIsClassicSeries = True) And strModel = "Crank Out" Then
                        ' Example: an opening of 30 by 50 gives width 25.75 and height 46.28125
                        ' without an operator or 45.484375 with one.
                        sngReturnWidth = sngOSMWidth - 4.25
                        If Not strController.Contains("Electronic Operator") Then
                            sngReturnHeight = sngOSMHeight - 3.71875
                        Else
                            sngReturnHeight = sngOSMHeight - 4.515625
                        End If
                    End If
                    ' Same recessed-head allowance as in the French casement branch, added after
                    ' the series and model test whether or not it matched.
                    If strScreenHardware = "Yes" Then sngReturnHeight = sngReturnHeight + 1.4375
                End If
            ElseIf CC_IsBasement(oWindow) = True Then
                ' Basement units take fixed deductions with no series, model or screen type test:
                ' 30 by 20 gives 26.0625 by 17.390625.
                sngReturnWidth = sngOSMWidth - 3.9375
                sngReturnHeight = sngOSMHeight - 2.609375
            ElseIf CC_IsDoubleHung(oWindow) = True Or CC_IsDoubleHungBay(oWindow) = True Then
                ' Double-hung sizes are built from glass sub-assemblies. The first list entry is
                ' read as the main sash and the second as the vent sash, and each value stays at
                ' 9999999 when the list is too short, which also pushes any sum that uses it far
                ' out of range.
                Dim sngGlassSubAssemblyWidth As Single = 9999999
                Dim sngGlassSubAssemblyHeight As Single = 9999999
                Dim sngVentGlassSubAssemblyWidth As Single = 9999999
                Dim sngVentGlassSubAssemblyHeight As Single = 9999999
                Dim ParentUnitGSAList As WindowList = GetGlassSubAssemblies(oWindow)
                If ParentUnitGSAList.Count > 0 Then
                    sngGlassSubAssemblyWidth = ParentUnitGSAList(0).Width
                    sngGlassSubAssemblyHeight = ParentUnitGSAList(0).Height
                End If
                ' The vent sash is the second entry; a list with only one entry leaves the vent
                ' width and height at the sentinel.
                If ParentUnitGSAList.Count > 1 Then
                    sngVentGlassSubAssemblyWidth = ParentUnitGSAList(1).Width
                    sngVentGlassSubAssemblyHeight = ParentUnitGSAList(1).Height
                End If

                ' In this series a screen answer containing Full spans both sashes. Its height is
                ' the two sub-assembly heights plus an allowance, and its cross bar sits just
                ' above the first sub-assembly.
                If blnIsLatitudeSeries = True Then
                    If strScreenType.Contains("Full") Then
                        ' The 3 1/4 text is checked in both the model answer and the product name;
                        ' only when neither contains it do the first allowances apply. Example:
                        ' sub-assemblies 34 wide and 28 high each give 35.28125 by 58.875, with
                        ' the cross bar at 29.
                        If Not strModel.Contains("3 1/4") And Not strSubProductName.Contains("3 1/4") Then
                            sngReturnWidth = sngGlassSubAssemblyWidth + 1.28125
                            sngReturnHeight = sngGlassSubAssemblyHeight + sngVentGlassSubAssemblyHeight + 2.875
                            sngReturnXBarLoc = sngGlassSubAssemblyHeight + 1
                        Else
                            ' The vintage question is read again here instead of using strVintage.
                            ' For the flanged three sides answer, sub-assemblies 34 wide and 28
                            ' high each give 35.875 by 58.984375, with the cross bar at 29.3125.
                            If GetQuestionCurrentBackEndValue(oWindow, "Unit", "Vintage") = "Flanged 3 Sides" Then
                                sngReturnWidth = sngGlassSubAssemblyWidth + (1 + 7 / 8)
                                sngReturnHeight = sngGlassSubAssemblyHeight + sngVentGlassSubAssemblyHeight + (2.875 + 1 / 8 - 1 / 64)
                                sngReturnXBarLoc = sngGlassSubAssemblyHeight + (1 + 5 / 16)
                            Else
                                ' Other deep-frame vintages use smaller allowances: width
                                ' +1.078125, height +2.6875 on the two sash heights, cross bar
                                ' +0.96875.
                                sngReturnWidth = sngGlassSubAssemblyWidth + 1.078125
                                sngReturnHeight = sngGlassSubAssemblyHeight + sngVentGlassSubAssemblyHeight + (2.625 + 1 / 16)
                                sngReturnXBarLoc = sngGlassSubAssemblyHeight + 0.96875
                            End If
                        End If
                    ElseIf Not strModel.Contains("3 1/4") And Not strSubProductName.Contains("3 1/4") Then
                        ' Half screens cover only the vent sash and are sized from the second
                        ' glass sub-assembly. A vent 34 by 28 gives 35.28125 by 30.0625.
                        sngReturnWidth = sngVentGlassSubAssemblyWidth + 1.28125
                        sngReturnHeight = sngVentGlassSubAssemblyHeight + (2 + 1 / 16)
                    Else
                        ' With the 3 1/4 text present the half screen is 0.203125 narrower: a vent
                        ' 34 by 28 gives 35.078125 by 29.96875.
                        sngReturnWidth = sngVentGlassSubAssemblyWidth + 1.078125
                        sngReturnHeight = sngVentGlassSubAssemblyHeight + (1.96875)
                    End If
                ElseIf blnIsWindquestSeries = True Then
                    ' Full screens in this series add 1.6875 to the two sash heights and place the
                    ' cross bar 0.84375 above the first sub-assembly. The +3/64 and -3/64 in the
                    ' width cancel, leaving a 1.9375 allowance.
                    If strScreenType.Contains("Full") Then
                        sngReturnWidth = sngGlassSubAssemblyWidth + (1.9375 - 3 / 64 + 3 / 64)
                        sngReturnHeight = sngGlassSubAssemblyHeight + sngVentGlassSubAssemblyHeight + 1.6875
                        sngReturnXBarLoc = sngGlassSubAssemblyHeight + (1 - 1 / 8 - 1 / 32)
                    Else
                        sngReturnWidth = sngVentGlassSubAssemblyWidth + (1 - 3 / 16)
                        ' The half-screen height here comes from the raw window height, not from
                        ' the opening or a sub-assembly: a window 60 high gives 30 - 1.875 =
                        ' 28.125.
                        sngReturnHeight = oWindow.Height / 2 - (2 - 1 / 8)
                    End If
                ElseIf blnIsForgentSeries = True Then
                    ' Width in this series comes from the raw window width less a color-dependent
                    ' amount, so neither the floor sill offset nor the sub-assembly widths affect
                    ' it. CC_IsForgent2_0 chooses between two sets of allowances.
                    If CC_IsForgent2_0(oWindow) = False Then
                        If strScreenType = "Full Screen" Then
                            ' Bronze or Black screen colors take the larger width deduction, 3.5
                            ' against 3.4375. With sashes 28 high each, the height is 60.125 and
                            ' the cross bar 30.0625; other colors give 60.1875 and 30.09375.
                            If strColor = "Bronze" Or strColor = "Black" Then
                                sngReturnWidth = oWindow.Width - (3.5)
                                sngReturnHeight = sngGlassSubAssemblyHeight + sngVentGlassSubAssemblyHeight + (4.125)
                                sngReturnXBarLoc = sngGlassSubAssemblyHeight + (2 + 1 / 16)
                            Else
                                sngReturnWidth = oWindow.Width - (3.4375)
                                sngReturnHeight = sngGlassSubAssemblyHeight + sngVentGlassSubAssemblyHeight + (4.1875 - 1 / 32 + 1 / 32)
                                sngReturnXBarLoc = sngGlassSubAssemblyHeight + (2 + 3 / 32)
                            End If
                        ElseIf strScreenType = "Half Screen" Then
                            If strColor = "Bronze" Or strColor = "Black" Then
                                sngReturnWidth = oWindow.Width - (3.5)
                                sngReturnHeight = sngVentGlassSubAssemblyHeight + (1 + 15 / 32)
                            Else
                                sngReturnWidth = oWindow.Width - (3.4375)
                                sngReturnHeight = sngVentGlassSubAssemblyHeight + (1 + 1 / 2 - 3 / 64 + 3 / 64)
                            End If
                        End If
                    Else
                        ' This variant deducts 0.75 less from the width than the one above. A
                        ' window 36 wide gives 33.25 for Bronze or Black and 33.3125 otherwise,
                        ' with cross bars 2.078125 or 2.109375 above the first sub-assembly.
                        If strScreenType = "Full Screen" Then
                            If strColor = "Bronze" Or strColor = "Black" Then
                                sngReturnWidth = oWindow.Width - (2.75)
                                sngReturnHeight = sngGlassSubAssemblyHeight + sngVentGlassSubAssemblyHeight + (4.09375)
                                sngReturnXBarLoc = sngGlassSubAssemblyHeight + (2 + 5 / 64 - 6 / 64 + 6 / 64)
                            Else
                                sngReturnWidth = oWindow.Width - (2.6875)
                                sngReturnHeight = sngGlassSubAssemblyHeight + sngVentGlassSubAssemblyHeight + (4.15625 - 1 / 32 + 1 / 32)
                                sngReturnXBarLoc = sngGlassSubAssemblyHeight + (2 + 7 / 64)
                            End If
                        ElseIf strScreenType = "Half Screen" Then
                            If strColor = "Bronze" Or strColor = "Black" Then
                                sngReturnWidth = oWindow.Width - (2.75)
                                ' Half screen allowances here are +1.515625 for Bronze or Black
                                ' and +1.546875 otherwise on the vent height.
                                sngReturnHeight = sngVentGlassSubAssemblyHeight + (1 + 33 / 64)
                            Else
                                sngReturnWidth = oWindow.Width - (2.6875)
                                sngReturnHeight = sngVentGlassSubAssemblyHeight + (1 + 35 / 64)
                            End If
                        End If
                    End If
                ElseIf Not strModel = "Magnum" And Not strModel = "Majesta" And Not strModel = "Old World Classic" Then
                    ' The nosing-with-screen-channel result selects larger width deductions and a
                    ' different cross bar allowance in the full and half screen cases.
                    Dim blnIsDHNoisingScreenChannel As Boolean = CC_IsDHNosingWithScreenChannel(oWindow)
                    If strScreenType.Contains("Retractable") Then
                        ' Retractable screens use opening-based deductions and set no cross bar:
                        ' 36 by 58.5 gives 34.75 by 55.953125.
                        sngReturnWidth = sngOSMWidth - 1.25
                        sngReturnHeight = sngOSMHeight - 2.546875
                    ElseIf strScreenType.Contains("Full") Then
                        ' Full screen with the nosing channel: an opening of 36 by 58.5 and a
                        ' first sub-assembly 28 high give 33.8125 by 56.703125 with the cross bar
                        ' at 30.015625.
                        If blnIsDHNoisingScreenChannel Then
                            sngReturnWidth = sngOSMWidth - 2.1875
                            sngReturnHeight = sngOSMHeight - 1.796875
                            sngReturnXBarLoc = sngGlassSubAssemblyHeight + (2 + 1 / 64 - 3 / 64 + 3 / 64)
                        Else
                            ' Without the channel the same unit gives 34.375 by 56.8125 with the
                            ' cross bar at 30.75.
                            sngReturnWidth = sngOSMWidth - 1.625
                            sngReturnHeight = sngOSMHeight - 1.6875
                            sngReturnXBarLoc = sngGlassSubAssemblyHeight + 2.75
                        End If
                    Else
                        Dim blnIsSterling As Boolean = True
                        If Not strModel.Contains("Sterling") = True Or blnIsSterling = True Then
                            ' Half screens are sized from the vent sub-assembly height: with a
                            ' vent 28 high and an opening 36 wide, the channel case gives 33.8125
                            ' by 32.1875 and the other case 34.375 by 32.0625.
                            If blnIsDHNoisingScreenChannel = True Then
                                sngReturnWidth = sngOSMWidth - (2 + 3 / 16)
                                sngReturnHeight = sngVentGlassSubAssemblyHeight + 4.1875
                            Else
                                sngReturnWidth = sngOSMWidth - (1 + 5 / 8)
                                sngReturnHeight = sngVentGlassSubAssemblyHeight + 4.0625
                            End If
                        Else
                            sngReturnWidth = sngOSMWidth - 3.9375
                            sngReturnHeight = sngVentGlassSubAssemblyHeight + 3.25
                        End If
                    End If
                ElseIf strModel = "Magnum" Then
                    ' This model deducts 2.25 from the width for every screen type. Full-screen
                    ' height and cross bar depend only on blnIsHeritageSeries.
                    sngReturnWidth = sngOSMWidth - 2.25
                    If strScreenType.Contains("Full") Then
                        If blnIsHeritageSeries Then
                            ' The two constants total 2.078125, so an opening 58.5 high gives
                            ' 56.421875, and a first sub-assembly 28 high puts the cross bar at
                            ' 30.796875.
                            sngReturnHeight = sngOSMHeight - (1.8828125 + 0.1953125)
                            sngReturnXBarLoc = sngGlassSubAssemblyHeight + 2.796875
                        Else
                            ' Without that series flag the full screen deducts 2.375, so 58.5
                            ' gives 56.125 with the cross bar 2.5 above the first sub-assembly.
                            sngReturnHeight = sngOSMHeight - (2.125 + 1 / 4)
                            sngReturnXBarLoc = sngGlassSubAssemblyHeight + (2 + 1 / 2)
                        End If
                    Else
                        If blnIsHeritageSeries Then
                            ' Half screens add 4.75 to the vent height with the series flag and
                            ' 3.5 without it.
                            sngReturnHeight = sngVentGlassSubAssemblyHeight + (4 + 3 / 4)
                        Else
                            sngReturnHeight = sngVentGlassSubAssemblyHeight + (3 + 1 / 2)
                        End If
                    End If
                ElseIf strModel = "Old World Classic" Then
                    ' This model has the largest width deduction, 7.125. Full screens deduct
                    ' 2.1875 from the height and place the cross bar 2.546875 above the first
                    ' sub-assembly.
                    sngReturnWidth = sngOSMWidth - (7 + 1 / 8)
                    If strScreenType.Contains("Full") Then
                        sngReturnHeight = sngOSMHeight - 2.1875
                        sngReturnXBarLoc = sngGlassSubAssemblyHeight + (2 + 35 / 64)
                    Else
                        sngReturnHeight = sngVentGlassSubAssemblyHeight + (4 + 3 / 4)
                    End If
                ElseIf strModel = "Majesta" Then
                    ' Only two series flags are handled for this model; any other series leaves
                    ' the sentinels. The 6/64 terms in the cross bar allowance cancel, leaving
                    ' 3.78125.
                    If blnIsHeritageSeries Then
                        sngReturnWidth = sngOSMWidth - 3.71875
                        If strScreenType.Contains("Full") Then
                            sngReturnHeight = sngOSMHeight - 3.015625
                            sngReturnXBarLoc = sngGlassSubAssemblyHeight + (3 + 25 / 32 - 6 / 64 + 6 / 64)
                        Else
                            sngReturnHeight = sngVentGlassSubAssemblyHeight + (5 + 5 / 32)
                        End If
                    ElseIf blnIsUltraSeries Then
                        ' The second series deducts 3.625 from the width and 3.0625 from a
                        ' full-screen height; half screens add 5.125 to the vent height.
                        sngReturnWidth = sngOSMWidth - 3.625
                        If strScreenType.Contains("Full") Then
                            sngReturnHeight = sngOSMHeight - 3.0625
                            sngReturnXBarLoc = sngGlassSubAssemblyHeight + (3 + 25 / 32 - 6 / 64 + 6 / 64)
                        Else
                            sngReturnHeight = sngVentGlassSubAssemblyHeight + (5 + 1 / 8)
                        End If

                    End If
                End If
            ElseIf CC_IsSingleHung(oWindow) = True Or CC_IsSingleHungBay(oWindow) = True Then
                ' Single-hung units follow the double-hung rules closely but read no first
                ' sub-assembly width. The vent sash is again the second list entry, and short
                ' lists leave the sentinels in place.
                Dim sngGlassSubAssemblyHeight As Single = 9999999
                Dim sngVentGlassSubAssemblyWidth As Single = 9999999
                Dim sngVentGlassSubAssemblyHeight As Single = 9999999
                Dim ParentUnitGSAList As WindowList = GetGlassSubAssemblies(oWindow)
                If ParentUnitGSAList.Count > 0 Then
                    sngGlassSubAssemblyHeight = ParentUnitGSAList(0).Height
                End If
                If ParentUnitGSAList.Count > 1 Then
                    sngVentGlassSubAssemblyWidth = ParentUnitGSAList(1).Width
                    sngVentGlassSubAssemblyHeight = ParentUnitGSAList(1).Height
                End If
                If blnIsLatitudeSeries = True Then
                    ' Both sizes come from the vent sub-assembly: a vent 34 by 28 gives 34.125 by
                    ' 27.890625.
                    sngReturnWidth = sngVentGlassSubAssemblyWidth + 1 / 8
                    sngReturnHeight = sngVentGlassSubAssemblyHeight + (1 - 7 / 64)
                ElseIf blnIsWindquestSeries = True Then
                    ' Here the height is the vent height less 0.25 and the width adds 0.8125: a
                    ' vent 34 by 28 gives 34.8125 by 27.75.
                    sngReturnWidth = sngVentGlassSubAssemblyWidth + (1 - 3 / 16)
                    sngReturnHeight = sngVentGlassSubAssemblyHeight - 1 / 4

                ElseIf Not strModel = "Magnum" And Not strModel = "Majesta" And Not strModel = "Old World Classic" Then
                    Dim blnIsDHNoisingScreenChannel As Boolean = CC_IsDHNosingWithScreenChannel(oWindow)
                    ' Retractable and full screens use the same deductions and cross bar rules as
                    ' the double-hung branch above.
                    If strScreenType.Contains("Retractable") Then
                        sngReturnWidth = sngOSMWidth - 1.25
                        sngReturnHeight = sngOSMHeight - 2.546875
                    ElseIf strScreenType.Contains("Full") Then
                        If blnIsDHNoisingScreenChannel Then
                            sngReturnWidth = sngOSMWidth - 2.1875
                            sngReturnHeight = sngOSMHeight - 1.796875
                            sngReturnXBarLoc = sngGlassSubAssemblyHeight + (2 + 1 / 64 - 3 / 64 + 3 / 64)
                        Else
                            sngReturnWidth = sngOSMWidth - 1.625
                            sngReturnHeight = sngOSMHeight - 1.6875
                            sngReturnXBarLoc = sngGlassSubAssemblyHeight + 2.75
                        End If
                    Else
                        Dim blnIsSterling As Boolean = True
                        If Not strModel.Contains("Sterling") = True And blnIsSterling = False Then
                            sngReturnWidth = sngOSMWidth - (2 + 3 / 4 + 1 / 64)
                            sngReturnHeight = sngVentGlassSubAssemblyHeight + (3 + 1 / 16)
                        ElseIf blnIsSterling = False Then
                            sngReturnWidth = sngOSMWidth - 3.9375
                            sngReturnHeight = sngVentGlassSubAssemblyHeight + 3.25
                        Else
                            If blnIsDHNoisingScreenChannel Then
                                sngReturnWidth = sngOSMWidth - (2 + 3 / 16)
                                sngReturnHeight = sngVentGlassSubAssemblyHeight + 4.1875
                            Else
                                sngReturnWidth = sngOSMWidth - (1 + 5 / 8)
                                sngReturnHeight = sngVentGlassSubAssemblyHeight + 4.0625
                            End If
                        End If
                    End If
                ElseIf strModel = "Magnum" Then
                    ' Unlike the double-hung version, the width here depends on the screen type,
                    ' and the half-screen width depends on blnIsHeritageSeries while the height
                    ' does not.
                    If strScreenType.Contains("Full") Then
                        sngReturnWidth = sngOSMWidth - 2.25
                        If blnIsHeritageSeries Then
                            sngReturnHeight = sngOSMHeight - (1.8828125 + 0.1953125)
                            sngReturnXBarLoc = sngGlassSubAssemblyHeight + 2.796875
                        Else
                            sngReturnHeight = sngOSMHeight - (2.125 + 1 / 4)
                            sngReturnXBarLoc = sngGlassSubAssemblyHeight + (2 + 1 / 2)
                        End If
                    Else
                        sngReturnHeight = sngVentGlassSubAssemblyHeight + (3 + 1 / 2)
                        If blnIsHeritageSeries Then
                            ' Half-screen example: an opening 36 wide gives 32.125 with the series
                            ' flag and 32.25 without it.
                            sngReturnWidth = sngOSMWidth - (3 + 7 / 8)
                        Else
                            sngReturnWidth = sngOSMWidth - 3.75
                        End If
                    End If
                ElseIf strModel = "Old World Classic" Then
                    ' Same sizes as the double-hung branch for this model.
                    sngReturnWidth = sngOSMWidth - (7 + 1 / 8)
                    If strScreenType.Contains("Full") Then
                        sngReturnHeight = sngOSMHeight - 2.1875
                        sngReturnXBarLoc = sngGlassSubAssemblyHeight + (2 + 35 / 64)
                    Else
                        sngReturnHeight = sngVentGlassSubAssemblyHeight + (4 + 3 / 4)
                    End If
                ElseIf strModel = "Majesta" Then
                    ' An older vintage with a non-full screen is checked first and overrides the
                    ' series-based sizes; a full screen of that vintage falls through to the
                    ' series tests. Full screens here place the cross bar 4.8125 above the first
                    ' sub-assembly, not at the double-hung allowance.
                    If strVintage = "Pre-#316" And Not strScreenType.Contains("Full") Then
                        sngReturnWidth = sngOSMWidth - (5 + 5 / 16)
                        sngReturnHeight = sngVentGlassSubAssemblyHeight + (3 + 9 / 16)
                    ElseIf blnIsHeritageSeries Then
                        sngReturnWidth = sngOSMWidth - 3.71875
                        If strScreenType.Contains("Full") Then
                            sngReturnHeight = sngOSMHeight - 3.015625
                            sngReturnXBarLoc = sngGlassSubAssemblyHeight + (4 + 13 / 16)
                        Else
                            sngReturnHeight = sngVentGlassSubAssemblyHeight + (5 + 5 / 32)
                        End If
                    ElseIf blnIsUltraSeries Then
                        sngReturnWidth = sngOSMWidth - 3.625
                        If strScreenType.Contains("Full") Then
                            sngReturnHeight = sngOSMHeight - 3.0625
                            sngReturnXBarLoc = sngGlassSubAssemblyHeight + (4 + 13 / 16)
                        Else
                            sngReturnHeight = sngVentGlassSubAssemblyHeight + (5 + 1 / 8)
                        End If
                    End If
                End If
            ElseIf CC_IsPocketWindow(oWindow) = True Then
                ' Pocket windows read both sub-assemblies like the double-hung branch; the second
                ' entry supplies the half-screen height.
                Dim sngGlassSubAssemblyWidth As Single = 9999999
                Dim sngGlassSubAssemblyHeight As Single = 9999999
                Dim sngVentGlassSubAssemblyWidth As Single = 9999999
                Dim sngVentGlassSubAssemblyHeight As Single = 9999999
                Dim ParentUnitGSAList As WindowList = GetGlassSubAssemblies(oWindow)
                If ParentUnitGSAList.Count > 0 Then
                    sngGlassSubAssemblyWidth = ParentUnitGSAList(0).Width
                    sngGlassSubAssemblyHeight = ParentUnitGSAList(0).Height
                End If
                If ParentUnitGSAList.Count > 1 Then
                    sngVentGlassSubAssemblyWidth = ParentUnitGSAList(1).Width
                    sngVentGlassSubAssemblyHeight = ParentUnitGSAList(1).Height
                End If
                If strScreenType.Contains("Full") Then
                    ' Full and half screens share one width deduction and differ only in height.
                    ' An opening 36 by 58.5 gives a full screen of 33.28125 by 56.40625, with the
                    ' cross bar 2.75 above the first sub-assembly.
                    sngReturnWidth = sngOSMWidth - 2.71875
                    sngReturnHeight = sngOSMHeight - 2.09375
                    sngReturnXBarLoc = sngGlassSubAssemblyHeight + 2.75
                Else
                    sngReturnWidth = sngOSMWidth - 2.71875
                    ' Half screens add 4.0625 to the vent height, so a vent 28 high gives 32.0625.
                    sngReturnHeight = sngVentGlassSubAssemblyHeight + (4 + 1 / 16)
                End If
            ElseIf CC_IsForgentSlidingWindow(oWindow) = True Then
                ' Sliding windows of this series read only the first sub-assembly. Full screens
                ' use twice its width plus an allowance, with the cross bar one sub-assembly width
                ' plus a little from the edge.
                Dim sngGlassSubAssemblyWidth As Single = 9999999
                Dim sngGlassSubAssemblyHeight As Single = 9999999
                Dim ParentUnitGSAList As WindowList = GetGlassSubAssemblies(oWindow)
                If ParentUnitGSAList.Count > 0 Then
                    sngGlassSubAssemblyWidth = ParentUnitGSAList(0).Width
                    sngGlassSubAssemblyHeight = ParentUnitGSAList(0).Height
                End If
                If CC_IsForgent2_0(oWindow) = False Then
                    If strScreenType = "Full Screen" Then
                        If strColor = "Bronze" Or strColor = "Black" Then
                            ' Example in the original variant with Bronze or Black: a sub-assembly
                            ' 30 wide gives 64.25 wide, with the cross bar at 32.125; the 3/64
                            ' terms cancel.
                            sngReturnWidth = sngGlassSubAssemblyWidth * 2 + (4.125 + 1 / 8)
                            sngReturnHeight = sngOSMHeight - 3.5
                            sngReturnXBarLoc = sngGlassSubAssemblyWidth + (2 + 1 / 8 - 3 / 64 + 3 / 64)
                        Else
                            ' Other colors give 64.3125 wide with the cross bar at 32.15625 for
                            ' the same sub-assembly.
                            sngReturnWidth = sngGlassSubAssemblyWidth * 2 + (4.25 + 1 / 16)
                            sngReturnHeight = sngOSMHeight - 3.4375
                            sngReturnXBarLoc = sngGlassSubAssemblyWidth + (2 + 5 / 32 - 3 / 64 + 3 / 64)
                        End If
                    ElseIf strScreenType = "Half Screen" Then
                        If strColor = "Bronze" Or strColor = "Black" Then
                            ' Half screens use half the opening width less a color-dependent
                            ' amount: an opening 72 wide gives 33.625 for Bronze or Black and
                            ' 33.75 otherwise.
                            sngReturnWidth = sngOSMWidth / 2 - (2 + 3 / 8)
                            sngReturnHeight = sngOSMHeight - 3.5
                        Else
                            sngReturnWidth = sngOSMWidth / 2 - (2 + 2 / 8)
                            sngReturnHeight = sngOSMHeight - 3.4375
                        End If
                    End If
                Else
                    If strScreenType = "Full Screen" Then
                        If strColor = "Bronze" Or strColor = "Black" Then
                            ' CC_IsForgent2_0 variant: a sub-assembly 30 wide gives 64.1875 with
                            ' the cross bar at 32.15625 for Bronze or Black, and 64.25 with the
                            ' cross bar at 32.1875 otherwise.
                            sngReturnWidth = sngGlassSubAssemblyWidth * 2 + (4.1875)
                            sngReturnHeight = sngOSMHeight - 2.75
                            sngReturnXBarLoc = sngGlassSubAssemblyWidth + (2 + 5 / 32 - 1 / 64 + 1 / 64)
                        Else
                            sngReturnWidth = sngGlassSubAssemblyWidth * 2 + (4.25)
                            sngReturnHeight = sngOSMHeight - 2.6875
                            sngReturnXBarLoc = sngGlassSubAssemblyWidth + (2 + 3 / 16)
                        End If
                    ElseIf strScreenType = "Half Screen" Then
                        If strColor = "Bronze" Or strColor = "Black" Then
                            ' Half screens here: an opening 72 wide gives 34.0625 for Bronze or
                            ' Black and 34.125 otherwise.
                            sngReturnWidth = sngOSMWidth / 2 - (1 + 15 / 16)
                            sngReturnHeight = sngOSMHeight - 2.6875
                        Else
                            sngReturnWidth = sngOSMWidth / 2 - (1 + 7 / 8)
                            sngReturnHeight = sngOSMHeight - 2.625
                        End If
                    End If
                End If
            ElseIf CC_IsDoubleSlider(oWindow) = True Then
                ' Double sliders read only the first sub-assembly; it supplies both the width and
                ' the height in this series branch.
                Dim sngGlassSubAssemblyWidth As Single = 9999999
                Dim sngGlassSubAssemblyHeight As Single = 9999999
                Dim ParentUnitGSAList As WindowList = GetGlassSubAssemblies(oWindow)
                If ParentUnitGSAList.Count > 0 Then
                    sngGlassSubAssemblyWidth = ParentUnitGSAList(0).Width
                    sngGlassSubAssemblyHeight = ParentUnitGSAList(0).Height
                End If
                If blnIsLatitudeSeries = True Then
                    If strScreenType.Contains("Full") Then
                        If Not strModel.Contains("3 1/4") Then
                            ' Example without the 3 1/4 text: a sub-assembly 30 by 40 gives
                            ' 62.3125 wide, a height just under 41.53125 and a cross bar at
                            ' 31.15625.
                            sngReturnWidth = sngGlassSubAssemblyWidth * 2 + (2.3125)
                            ' The -1/16 and +1/16 cancel, and the final millionth puts the height
                            ' a hair below the exact sum.
                            sngReturnHeight = sngGlassSubAssemblyHeight + (1.53125 - 1 / 16 + 1 / 16) - 1 / 1000000
                            sngReturnXBarLoc = sngGlassSubAssemblyWidth + (1 + 5 / 32)
                        Else
                            ' With the 3 1/4 text, a sub-assembly 30 by 40 gives 61.875 by
                            ' 41.171875 with the cross bar at 30.9375.
                            sngReturnWidth = sngGlassSubAssemblyWidth * 2 + (1 + 7 / 8)
                            sngReturnHeight = sngGlassSubAssemblyHeight + (1.171875)
                            sngReturnXBarLoc = sngGlassSubAssemblyWidth + 15 / 16
                        End If
                    Else
                        If Not strModel.Contains("3 1/4") Then
                            ' Half screens cover one sub-assembly: 30 wide gives 31.25, or
                            ' 31.046875 with the 3 1/4 text.
                            sngReturnWidth = sngGlassSubAssemblyWidth + (1 + 1 / 4)
                            sngReturnHeight = sngGlassSubAssemblyHeight + (1.53125 - 1 / 16 + 1 / 16) - 1 / 1000000
                        Else
                            sngReturnWidth = sngGlassSubAssemblyWidth + (1 + 3 / 64)
                            sngReturnHeight = sngGlassSubAssemblyHeight + (1.171875)
                        End If
                    End If

                ElseIf Not blnIsWindquestSeries = True Then
                    ' Every series except the two flagged ones uses opening-based sizes here.
                    If strScreenType.Contains("Full") Then
                        sngReturnWidth = sngOSMWidth - (1 + 5 / 8)
                        sngReturnHeight = sngOSMHeight - 1.6875
                        ' The cross bar is half the screen width just computed, so the width must
                        ' be assigned first: an opening 72 wide gives 70.375 and a cross bar at
                        ' 35.1875.
                        sngReturnXBarLoc = sngReturnWidth / 2
                    Else
                        ' Half screens take half the opening less 1.125: 72 wide gives 34.875.
                        sngReturnWidth = sngOSMWidth / 2 - (1 + 1 / 8)
                        sngReturnHeight = sngOSMHeight - 1.6875
                    End If
                End If
            ElseIf CC_IsSingleSlider(oWindow) Then
                Dim sngGlassSubAssemblyWidth As Single = 9999999
                Dim sngGlassSubAssemblyHeight As Single = 9999999
                Dim lstGSAs As WindowList = GetGlassSubAssemblies(oWindow)
                ' The reverse operation answer matters only when blnIsWindquestSeries is set. If
                ' it is Yes and a second sub-assembly exists, that entry's height replaces the
                ' first.
                Dim strSliderSashOrientation As String = GetQuestionCurrentBackEndValue(oWindow, "Unit", "Reverse Operation")
                If (lstGSAs).Count > 0 Then
                    sngGlassSubAssemblyWidth = lstGSAs(0).Width
                    sngGlassSubAssemblyHeight = lstGSAs(0).Height
                End If
                If lstGSAs.Count > 1 And blnIsWindquestSeries And strSliderSashOrientation = "Yes" Then
                    sngGlassSubAssemblyHeight = lstGSAs(1).Height
                End If
                If blnIsLatitudeSeries Then
                    ' Sized from the sub-assembly: 30 by 40 gives 29.609375 by 40.125.
                    sngReturnWidth = sngGlassSubAssemblyWidth - 25 / 64
                    sngReturnHeight = sngGlassSubAssemblyHeight + (1 / 8)
                ElseIf blnIsWindquestSeries Then
                    ' Sized from the sub-assembly: 30 by 40 gives 29.6875 by 40.875.
                    sngReturnWidth = sngGlassSubAssemblyWidth - 5 / 16
                    sngReturnHeight = sngGlassSubAssemblyHeight + (7 / 8)
                ElseIf strScreenType.Contains("Full") Then
                    ' Other series use the same opening-based rules as the double slider,
                    ' including a cross bar at half the computed width.
                    sngReturnWidth = sngOSMWidth - (1 + 5 / 8)
                    sngReturnHeight = sngOSMHeight - 1.6875
                    sngReturnXBarLoc = sngReturnWidth / 2
                Else
                    sngReturnWidth = sngOSMWidth / 2 - (1 + 1 / 8)
                    sngReturnHeight = sngOSMHeight - 1.6875
                End If
            ElseIf CC_IsForgentTripleSlidingWindow(oWindow) = True Then
                ' Triple sliders of this series set the cross bar to 0 explicitly, so an "XBar"
                ' request returns 0. The width is the first sub-assembly plus a color- and
                ' variant-dependent allowance.
                Dim sngGlassSubAssemblyWidth As Single = 9999999
                Dim sngGlassSubAssemblyHeight As Single = 9999999
                Dim ParentUnitGSAList As WindowList = GetGlassSubAssemblies(oWindow)
                If ParentUnitGSAList.Count > 0 Then
                    sngGlassSubAssemblyWidth = ParentUnitGSAList(0).Width
                    sngGlassSubAssemblyHeight = ParentUnitGSAList(0).Height
                End If
                If CC_IsForgent2_0(oWindow) = False Then
                    If strColor = "Bronze" Or strColor = "Black" Then
                        ' Example in the original variant: a sub-assembly 30 wide gives 31.53125
                        ' for Bronze or Black and 31.59375 otherwise.
                        sngReturnWidth = sngGlassSubAssemblyWidth + (1 + 17 / 32)
                        sngReturnHeight = sngOSMHeight - 3.5
                        sngReturnXBarLoc = 0
                    Else
                        sngReturnWidth = sngGlassSubAssemblyWidth + (1 + 19 / 32)
                        sngReturnHeight = sngOSMHeight - 3.4375
                        sngReturnXBarLoc = 0
                    End If
                Else
                    If strColor = "Bronze" Or strColor = "Black" Then
                        ' In the CC_IsForgent2_0 variant the same sub-assembly gives 31.546875 for
                        ' Bronze or Black and 31.609375 otherwise.
                        sngReturnWidth = sngGlassSubAssemblyWidth + (1 + 35 / 64)
                        sngReturnHeight = sngOSMHeight - 2.6875
                        sngReturnXBarLoc = 0
                    Else
                        sngReturnWidth = sngGlassSubAssemblyWidth + (1 + 39 / 64)
                        sngReturnHeight = sngOSMHeight - 2.625
                        sngReturnXBarLoc = 0
                    End If
                End If
            ElseIf CC_IsTripleSlider(oWindow) Then
                Dim sngGlassSubAssemblyWidth As Single = 9999999
                Dim sngGlassSubAssemblyHeight As Single = 9999999
                Dim ParentUnitGSAList As WindowList = GetGlassSubAssemblies(oWindow)
                If ParentUnitGSAList.Count > 0 Then
                    sngGlassSubAssemblyWidth = ParentUnitGSAList(0).Width
                    sngGlassSubAssemblyHeight = ParentUnitGSAList(0).Height
                End If
                If blnIsLatitudeSeries = True Then
                    If Not strModel.Contains("3 1/4") Then
                        ' The 4/64 terms cancel, leaving a height allowance of 0.625: a
                        ' sub-assembly 30 by 40 gives 30.09375 by 40.625.
                        sngReturnWidth = sngGlassSubAssemblyWidth + (3 / 32)
                        sngReturnHeight = sngGlassSubAssemblyHeight + (5 / 8 - 4 / 64 + 4 / 64)
                    Else
                        ' With the 3 1/4 text the allowances are +0.59375 wide and +0.515625 high.
                        sngReturnWidth = sngGlassSubAssemblyWidth + (19 / 32)
                        sngReturnHeight = sngGlassSubAssemblyHeight + (33 / 64)
                    End If
                ElseIf Not blnIsWindquestSeries = True Then
                    ' Other series except the blnIsWindquestSeries one add 2.125 to the width and
                    ' 5.125 to the height of the first sub-assembly.
                    sngReturnWidth = sngGlassSubAssemblyWidth + (1 + 1 / 8 + 1)
                    sngReturnHeight = sngGlassSubAssemblyHeight + (4 + 7 / 8 + 1 / 4)
                End If
            ElseIf CC_IsPictureSlider(oWindow) = True Then
                ' Only the blnIsLatitudeSeries case assigns sizes, using the same sub-assembly
                ' allowances as the single slider.
                Dim sngGlassSubAssemblyWidth As Single = 9999999
                Dim sngGlassSubAssemblyHeight As Single = 9999999
                Dim ParentUnitGSAList As WindowList = GetGlassSubAssemblies(oWindow)
                If ParentUnitGSAList.Count > 0 Then
                    sngGlassSubAssemblyWidth = ParentUnitGSAList(0).Width
                    sngGlassSubAssemblyHeight = ParentUnitGSAList(0).Height
                End If
                If blnIsLatitudeSeries = True Then
                    sngReturnWidth = sngGlassSubAssemblyWidth - 25 / 64
                    sngReturnHeight = sngGlassSubAssemblyHeight + (1 / 8)
                ElseIf blnIsWindquestSeries = True Then
                End If
            ElseIf CC_IsDoubleSliding(oWindow) = True Then
                ' Double sliding units use fixed deductions of 2.125 and 2.1875 for every screen
                ' type.
                sngReturnWidth = sngOSMWidth - (2 + 1 / 8)
                sngReturnHeight = sngOSMHeight - 2.1875
            ElseIf CC_IsSingleSliding(oWindow) = True Then
                ' Retractable screens take half the opening width less 2.25, full screens the
                ' whole opening less 2.1875, and anything else half the width less 2.5625. An
                ' opening 72 wide gives 33.75, 69.8125 or 33.4375.
                If strScreenType.Contains("Retractable") Then
                    sngReturnWidth = sngOSMWidth / 2 - (2 + 4 / 16)
                    sngReturnHeight = sngOSMHeight - 3.75
                ElseIf strScreenType.Contains("Full") Then
                    sngReturnWidth = sngOSMWidth - (2 + 3 / 16)
                    sngReturnHeight = sngOSMHeight - 2.1875
                Else
                    sngReturnWidth = sngOSMWidth / 2 - (2 + 9 / 16)
                    sngReturnHeight = sngOSMHeight - (3 + 15 / 16)
                End If
            ElseIf CC_IsTripleSliding(oWindow) Then
                Dim sngGlassSubAssemblyWidth As Single = 9999999
                Dim sngGlassSubAssemblyHeight As Single = 9999999
                Dim ParentUnitGSAList As WindowList = GetGlassSubAssemblies(oWindow)
                If ParentUnitGSAList.Count > 0 Then
                    sngGlassSubAssemblyWidth = ParentUnitGSAList(0).Width
                    sngGlassSubAssemblyHeight = ParentUnitGSAList(0).Height
                End If
                ' Retractable screens here take a quarter of the opening: 144 wide gives 33.625.
                ' Half screens are built on the first sub-assembly, not on the opening.
                If strScreenType.Contains("Retractable") Then
                    sngReturnWidth = sngOSMWidth / 4 - (2 + 3 / 8)
                    sngReturnHeight = sngOSMHeight - 3.75
                ElseIf strScreenType.Contains("Full") Then
                    sngReturnWidth = sngOSMWidth - (2 + 3 / 16)
                    sngReturnHeight = sngOSMHeight - 2.1875
                Else
                    ' A sub-assembly 30 by 40 gives a half screen of 30.40625 by 42.703125.
                    sngReturnWidth = sngGlassSubAssemblyWidth + (13 / 32)
                    sngReturnHeight = sngGlassSubAssemblyHeight + (2 + 45 / 64)
                End If
            ElseIf CC_IsQuadSliding(oWindow) Then
                Dim sngGlassSubAssemblyWidth As Single = 9999999
                Dim sngGlassSubAssemblyHeight As Single = 9999999
                Dim strHing As String = GetQuestionCurrentBackEndValue(oWindow, "Unit", "Hinging")
                Dim ParentUnitGSAList As WindowList = GetGlassSubAssemblies(oWindow)
                ' The hinging answer picks the sizing. For the one hinging code shown, the first
                ' sub-assembly is used and retractable screens are a quarter of the opening; for
                ' any other answer, the second sub-assembly is used and retractable screens are
                ' half the opening.
                If strHing = "ASSA" Then
                    If ParentUnitGSAList.Count > 0 Then
                        sngGlassSubAssemblyWidth = ParentUnitGSAList(0).Width
                        sngGlassSubAssemblyHeight = ParentUnitGSAList(0).Height
                    End If
                    If strScreenType.Contains("Retractable") Then
                        sngReturnWidth = sngOSMWidth / 4 - (2 + 3 / 8)
                        sngReturnHeight = sngOSMHeight - 3.75
                    ElseIf strScreenType.Contains("Full") Then
                        sngReturnWidth = sngOSMWidth - (2 + 3 / 16)
                        sngReturnHeight = sngOSMHeight - 2.1875
                    Else
                        sngReturnWidth = sngGlassSubAssemblyWidth + (13 / 32)
                        sngReturnHeight = sngGlassSubAssemblyHeight + (2 + 45 / 64)
                    End If
                Else
                    If ParentUnitGSAList.Count > 1 Then
                        sngGlassSubAssemblyWidth = ParentUnitGSAList(1).Width
                        sngGlassSubAssemblyHeight = ParentUnitGSAList(1).Height
                    End If
                    If strScreenType.Contains("Retractable") Then
                        ' Example: an opening 144 wide gives 72 - 3.71875 = 68.28125.
                        sngReturnWidth = sngOSMWidth / 2 - (3 + 23 / 32)
                        sngReturnHeight = sngOSMHeight - 3.75
                    ElseIf strScreenType.Contains("Full") Then
                        sngReturnWidth = sngOSMWidth - (2 + 3 / 16)
                        sngReturnHeight = sngOSMHeight - 2.1875
                    Else
                        ' Non-retractable, non-full screens here span two sub-assemblies: a second
                        ' entry 30 by 40 gives 61.6875 by 42.703125.
                        sngReturnWidth = sngGlassSubAssemblyWidth * 2 + (1 + 11 / 16)
                        sngReturnHeight = sngGlassSubAssemblyHeight + (2 + 45 / 64)
                    End If
                End If
            ElseIf CC_IsExteriorDoor(oWindow) Then
                ' Exterior doors read their hinging, sidelite operation and sash material answers.
                ' They also gather the sash sub-units and glass sub-assemblies; only the first
                ' entry of each list is used below.
                Dim strDoorType As String = GetQuestionCurrentBackEndValue(oWindow, "Unit", "Hinging")
                Dim strSideLiteOp As String = GetQuestionCurrentBackEndValue(oWindow, "Unit", "Sidelite Operation")
                strSashMaterial = GetQuestionCurrentBackEndValue(oWindow, "Unit", "Sash Material")
                Dim FixedSashSubAssembly As WindowList = oWindow.SubUnits.GetByType(SubUnitTypes.Sash)
                Dim GlassSBG As WindowList = GetGlassSubAssemblies(oWindow)
                Dim strCladProfile As String = GetQuestionCurrentBackEndValue(oWindow, "Unit", "Clad Profile")
                ' The door sill answer belongs to the parent wrapping, not to the door, so it is
                ' read from oWindow.ParentWrapping.
                Dim strDoorSill As String = GetQuestionCurrentBackEndValue(oWindow.ParentWrapping, "Casing-Jambs-Trim", "Door Sill")
                ' Sidelites with a venting operation are sized here, split into outswing and
                ' inswing. Every other door falls to the Else part, which sizes swinging and
                ' sliding screens.
                If strDoorType = "SDLT" And strSideLiteOp.Contains("Venting") Then
                    Dim strOperation As String = GetQuestionCurrentBackEndValue(oWindow, "Unit", "Operation")
                    Dim strDoorHardware As String = GetQuestionCurrentBackEndValue(oWindow, "Hardware-Accessories", "Door Hardware")
                    If strOperation = "Outswing" Then
                        ' Either the multi-point hardware answer or a plain screen answer selects
                        ' these sizes. Because this test comes first, a plain screen answer wins
                        ' even when push-out locks are chosen. An opening of 30 by 80 gives
                        ' 25.1875 by 74.75.
                        If strDoorHardware = "706 Casement Multi-Point" Or strScreenType = "Screen" Then
                            sngReturnHeight = sngOSMHeight - 5.25
                            sngReturnWidth = sngOSMWidth - 4.8125
                        ElseIf strDoorHardware = "Single Point Pushout Locks" Or strScreenType = "Swinging Screen" Then
                            ' Push-out locks or a swinging screen answer size the swinging screen
                            ' first; the screen is then 2.09375 narrower and 2.15625 shorter. An
                            ' opening of 30 by 80 gives a swinging screen of 26.0625 by 75.65625
                            ' and a screen of 23.96875 by 73.5.
                            sngReturnSwingingScreenWidth = sngOSMWidth - 3.9375
                            sngReturnSwingingScreenHeight = sngOSMHeight - 4.34375
                            sngReturnWidth = sngReturnSwingingScreenWidth - 2.09375
                            sngReturnHeight = sngReturnSwingingScreenHeight - 2.15625
                        End If
                    Else
                        ' Inswing sidelites need the jamb depth, read from the parent wrapping and
                        ' converted by CommonConstants.Frac2Num. A frame thickness answer of 2 1/4
                        ' inches lowers it by 0.5 before it is compared.
                        Dim strFrameThickness As String = GetQuestionCurrentBackEndValue(oWindow, "Unit", "Frame Thickness")
                        Dim strJambDepth As String = GetQuestionCurrentBackEndValue(oWindow.ParentWrapping, "Casing-Jambs-Trim", "Jamb Depth")
                        Dim sngJambDepth As Single = CommonConstants.Frac2Num(strJambDepth)
                        If strFrameThickness = "2 1/4""" Then
                            sngJambDepth = sngJambDepth - 0.5
                        End If
                        ' The width deduction is the same for every sill and series; only the
                        ' height varies.
                        sngReturnWidth = sngOSMWidth - 1.75

                        ' Only two series flags are handled; for any other series the height keeps
                        ' its sentinel while the width is already set.
                        If blnIsUltraSeries Then
                            If strDoorSill = "Aluminum" Then
                                ' In this series the aluminum sill and any unlisted sill deduct
                                ' 2.1875, the ADA sill 1.375 and the adjustable wood cap 1.5625,
                                ' whatever the jamb depth.
                                sngReturnHeight = sngOSMHeight - 2.1875
                            ElseIf strDoorSill = "ADA-compliant w/ Thermal Break" Then
                                sngReturnHeight = sngOSMHeight - 1.375
                            ElseIf strDoorSill = "Adjustable Wood Cap" Then
                                sngReturnHeight = sngOSMHeight - 1.5625
                            Else
                                sngReturnHeight = sngOSMHeight - 2.1875
                            End If
                        ElseIf blnIsHeritageSeries Then
                            If strDoorSill = "Aluminum" Then
                                sngReturnHeight = sngOSMHeight - 2.1875
                            ElseIf strDoorSill = "ADA-compliant w/ Thermal Break" Then
                                sngReturnHeight = sngOSMHeight - 1.375
                            ElseIf strDoorSill = "Adjustable Wood Cap" Then
                                ' The wood cap deduction steps down as the jamb gets deeper: up to
                                ' 5.25 takes 1.5625, up to 6 takes 1.5, deeper takes 1.4375. A
                                ' converted depth of 6.5625 on a 2 1/4 frame becomes 6.0625 and
                                ' takes 1.4375.
                                If sngJambDepth <= 5.25 Then
                                    sngReturnHeight = sngOSMHeight - 1.5625
                                ElseIf sngJambDepth <= 6 Then
                                    sngReturnHeight = sngOSMHeight - 1.5
                                Else
                                    sngReturnHeight = sngOSMHeight - 1.4375
                                End If
                            Else
                                ' Unlisted sills use the same depth bands with deductions of
                                ' 2.1875, 2.125 and 2.0625.
                                If sngJambDepth <= 5.25 Then
                                    sngReturnHeight = sngOSMHeight - 2.1875
                                ElseIf sngJambDepth <= 6 Then
                                    sngReturnHeight = sngOSMHeight - 2.125
                                Else
                                    sngReturnHeight = sngOSMHeight - 2.0625
                                End If
                            End If
                        End If
                    End If

                Else
                    ' The swinging screen width is set for every door that reaches this part. Its
                    ' deduction is chosen by series and the clad profile answer, and it is
                    ' returned only for a "Swinging Screen Width" request.
                    If blnIsVistaLuxeSeries Then
                        sngReturnSwingingScreenWidth = sngOSMWidth - 1.75
                    ElseIf (blnIsHeritageSeries And Not strCladProfile = "Yes") Or blnIsUltraSeries Then
                        sngReturnSwingingScreenWidth = sngOSMWidth - 1.625
                    Else
                        sngReturnSwingingScreenWidth = sngOSMWidth - 2.15625
                    End If
                    ' Sliding screen width: the flagged series builds it from the first glass
                    ' sub-assembly plus 7.9375. Other series use half the raw window width for
                    ' fiberglass sashes, or the first fixed sash plus 0.375.
                    If blnIsLatitudeSeries Then
                        If GlassSBG.Count > 0 Then
                            Dim sngGlassSubAssemblyWidth As Single = GlassSBG(0).Width
                            sngReturnSlidingScreenWidth = sngGlassSubAssemblyWidth + (8 - 1 / 16)
                        End If
                    Else
                        If strSashMaterial = "Fiberglass" Then
                            ' A fiberglass door 72 wide gives 36 - 1.3125 + 0.40625 = 35.09375.
                            sngReturnSlidingScreenWidth = (oWindow.Width / 2 - 1.3125) + (13 / 32)
                        ElseIf FixedSashSubAssembly.Count > 0 Then
                            Dim sngSashWidth As Single = FixedSashSubAssembly(0).Width
                            sngReturnSlidingScreenWidth = sngSashWidth + ((3 / 8))
                        End If
                    End If
                    ' A screen answer containing Swinging sizes the screen from the opening with
                    ' the same series split as the swinging width above. The height then depends
                    ' on whether the sill answer is the bronze adjustable one.
                    If strScreenType.Contains("Swinging") Then
                        If blnIsVistaLuxeSeries Then
                            sngReturnWidth = sngOSMWidth - 1.75
                        ElseIf (blnIsHeritageSeries And Not strCladProfile = "Yes") Or blnIsUltraSeries Then
                            sngReturnWidth = sngOSMWidth - 1.625
                        Else
                            sngReturnWidth = sngOSMWidth - 2.15625
                        End If
                        If Not strDoorSill = "Bronze Adjustable" Then
                            If blnIsVistaLuxeSeries Then
                                ' Without the bronze adjustable sill the height deductions are
                                ' 1.28125, 2.109375 and 2.375 for the three series cases. With it,
                                ' the deductions are 1.5625 or 1.71875.
                                sngReturnHeight = sngOSMHeight - (1 + 9 / 32)
                            ElseIf (blnIsHeritageSeries And Not strCladProfile = "Yes") Or blnIsUltraSeries Then
                                sngReturnHeight = sngOSMHeight - (2 + 7 / 64)
                            Else
                                sngReturnHeight = sngOSMHeight - (2 + 3 / 8)
                            End If
                        Else
                            If (blnIsHeritageSeries And Not strCladProfile = "Yes") Or blnIsUltraSeries Then
                                sngReturnHeight = sngOSMHeight - (1 + 9 / 16)
                            Else
                                sngReturnHeight = sngOSMHeight - (1 + 23 / 32)
                            End If
                        End If
                    ElseIf blnIsLatitudeSeries Then
                        ' Without a swinging screen, the flagged series sizes from the first glass
                        ' sub-assembly. A sub-assembly 30 by 70 gives 37.9375 by 77.1875, and an
                        ' empty list leaves the sentinels.
                        If GlassSBG.Count > 0 Then
                            Dim sngGlassSubAssemblyWidth As Single = GlassSBG(0).Width
                            Dim sngGlassSubAssemblyHeight As Single = GlassSBG(0).Height
                            sngReturnWidth = sngGlassSubAssemblyWidth + (8 - 1 / 16)
                            sngReturnHeight = sngGlassSubAssemblyHeight + (7 + 3 / 16)
                        End If
                    Else
                        ' Fiberglass doors use the raw window size, not the opening, so the floor
                        ' sill offset is not applied. A door 80 high gives 77.21875 with an
                        ' aluminum sill and 77.8125 otherwise.
                        If strSashMaterial = "Fiberglass" Then
                            sngReturnWidth = (oWindow.Width / 2 - 1.3125) + (13 / 32)
                            If strDoorSill = "Aluminum" Then
                                sngReturnHeight = oWindow.Height - (2 + 23 / 32) - 1 / 16
                            Else
                                sngReturnHeight = oWindow.Height - (2 + 8 / 16) + 5 / 16
                            End If
                        ElseIf FixedSashSubAssembly.Count > 0 Then
                            ' Other doors are sized from the first fixed sash plus 0.375 in width;
                            ' a door with no sash sub-unit keeps the sentinels.
                            Dim sngSashWidth As Single = FixedSashSubAssembly(0).Width
                            Dim sngSashHeight As Single = FixedSashSubAssembly(0).Height
                            sngReturnWidth = sngSashWidth + (1 / 4 + 1 / 8)
                            ' A double sliding screen adds a further 0.5 to the width computed
                            ' from the sash.
                            If strScreenType = "Double Sliding Screen" Then
                                sngReturnWidth = sngReturnWidth + 1 / 2
                            End If
                            If strDoorSill = "Aluminum" Then
                                ' CC_IsRemodSize selects a slightly smaller allowance in both sill
                                ' cases. With an aluminum sill the height is the sash less 0.09375
                                ' instead of 0.0625; otherwise it is the sash plus 0.28125 instead
                                ' of 0.3125.
                                If CC_IsRemodSize(oWindow) Then
                                    sngReturnHeight = sngSashHeight - (1 / 16 + 1 / 32)
                                Else
                                    sngReturnHeight = sngSashHeight - 1 / 16
                                End If
                            Else
                                If CC_IsRemodSize(oWindow) Then
                                    sngReturnHeight = sngSashHeight + (9 / 32)
                                Else
                                    sngReturnHeight = sngSashHeight + (5 / 16)
                                End If
                            End If
                        End If
                    End If
                End If
            ElseIf CC_IsSlidingDoor(oWindow) Then
                ' Sliding doors size by series first, then by product type and model answer.
                strSashMaterial = GetQuestionCurrentBackEndValue(oWindow, "Unit", "Sash Material")
                If blnIsLatitudeSeries Then
                    ' Product type TT uses quarter widths rounded to 1/64. Other product types use
                    ' half the opening less 0.5, since the +1/2 and -1/2 cancel: an opening 72
                    ' wide gives 35.5.
                    If oWindow.ProductType <> ProductTypes.TT Then
                        sngReturnWidth = (sngOSMWidth + 1 / 2 - 1 / 2) / 2D - (1 / 2)
                    Else
                        ' Round works in units of 1/64: an opening 100.1 wide gives 99.6 / 4 =
                        ' 24.9, times 64 is 1593.6, rounded to 1594, giving 24.90625. Math.Round
                        ' sends exact halves to the even integer by default.
                        sngReturnWidth = Round((sngOSMWidth + 1 / 2 - 1) / 4D * 64) / 64
                    End If
                    ' The height nets a 2.1875 deduction, so 80 gives 77.8125.
                    sngReturnHeight = sngOSMHeight + 1 / 2 - (2 + 11 / 16)
                ElseIf blnIsWindquestSeries Then
                    ' Example: an opening of 72 by 80 gives (72.5) / 2 - 1.75 = 34.5 wide and 77
                    ' high.
                    sngReturnWidth = ((sngOSMWidth + 1 / 2) / 2D - (1 + 3 / 4))
                    sngReturnHeight = sngOSMHeight + 1 / 2 - (3 + 1 / 2)
                ElseIf Not oWindow.ProductType = ProductTypes.GAx And Not oWindow.ProductType = ProductTypes.SCSL Then
                    ' The width divides the opening by 2, 3 or 4 depending on product type, with
                    ' its own adjustment, rounded to 1/64 for the latter two. Other product types
                    ' leave the width at the sentinel, while the height is still set to the
                    ' opening less 3.438.
                    If blnIsTeutonicSeries Then
                        If oWindow.ProductType = ProductTypes.SdG Then
                            sngReturnWidth = sngOSMWidth / 2 - (1 / 2)
                        ElseIf oWindow.ProductType = ProductTypes.GDDx Then
                            ' Example: an opening 120 wide gives 40 - 1.083 = 38.917, times 64 is
                            ' 2490.688, rounded to 2491, giving 38.921875.
                            sngReturnWidth = Round((sngOSMWidth / 3 - 1.083) * 64) / 64
                        ElseIf oWindow.ProductType = ProductTypes.TT Then
                            ' Example: an opening 144 wide gives 36 + 0.25 = 36.25, which is
                            ' already a whole number of 64ths.
                            sngReturnWidth = Round(((sngOSMWidth / 4) + (1 / 4)) * 64) / 64
                        End If
                        sngReturnHeight = sngOSMHeight - 3.438
                    ElseIf strModel = "Garden-Aire" Or blnIsVistaLuxeSeries Or strModel = "Complementary Forgent - Wood" Then
                        ' These models and blnIsVistaLuxeSeries take the sash opening size from
                        ' the shared CustomValue routines, then subtract 0.25 from the width and
                        ' add 1.28125 to the height.
                        Dim sngGranularWidth As Single = CustomValue("CalculateSashOSMWidth", oWindow.ParentCommon, oWindow)
                        Dim sngGranularHeight As Single = CustomValue("CalculateSashOSMHeight", oWindow.ParentCommon, oWindow)
                        sngReturnWidth = sngGranularWidth - (1 / 4)
                        sngReturnHeight = sngGranularHeight + (1 + 9 / 32)
                    ElseIf strModel = "Viewport" Then
                        If Not oWindow.ProductType = ProductTypes.GAx And Not oWindow.ProductType = ProductTypes.SCSL Then
                            ' This model uses the raw window size. The width divides the window
                            ' width by 2 or 3 depending on product type before subtracting 1.25: a
                            ' window 72 wide of type SdG gives 36.25 - 1.25 = 35. The height is
                            ' the raw height less 1.375.
                            Dim zero1 As New Single
                            Dim zero2 As New Single
                            zero2 = (oWindow.Height - 2.25)
                            If (oWindow.ProductType = ProductTypes.SdG) Or (oWindow.ProductType = ProductTypes.GDD2) Then
                                zero1 = (oWindow.Width + 1 / 2) / 2
                            ElseIf (oWindow.ProductType = ProductTypes.GDDx) Or (oWindow.ProductType = ProductTypes.PL) Then
                                zero1 = (oWindow.Width - 1.75) / 3
                            End If
                            sngReturnWidth = (zero1 - 1.25)
                            sngReturnHeight = (zero2 + (7 / 8))
                        End If
                    End If
                End If
            ElseIf CC_IsFoldingDoorOrWindow(oWindow) Or CC_IsMultiSlide(oWindow) Then
                ' Folding and multi-slide units read their sill, mounting location, screen
                ' operation and pocket answers here. These feed the edge adjustments and the
                ' single or double split below.
                Dim strDoorSill As String = GetQuestionCurrentBackEndValue(oWindow.ParentWrapping, "Casing-Jambs-Trim", "Door Sill")
                Dim strScreenMountingLocation As String = GetQuestionCurrentBackEndValue(oWindow, "Hardware-Accessories", "Screen Mounting Location")
                Dim strOperation As String = GetQuestionCurrentBackEndValue(oWindow, "Hardware-Accessories", "Screen Operation")
                ' The screen type read at the start is replaced by the result of the
                ' ReturnPleatedRetractableSlidingScreenType routine, so every kit name compared
                ' below comes from that routine.
                strScreenType = CustomString("ReturnPleatedRetractableSlidingScreenType", oWindow.ParentCommon, oWindow)
                Dim strPocket As String = GetQuestionCurrentBackEndValue(oWindow, "Unit", "Pocket")
                ' The typical extension jamb thickness comes from the library's class function
                ' call. It is used both as an edge adjustment and as part of the lookup table
                ' name.
                Dim sngOrhSoTk As Single = CSng(oWindow.LibraryObject.RunPKLibraryClassFunction(1028, "BillOfMaterials_Wrapping", "WoodAddExtensionJambParts_GetXJBInfo_TypicalThicknesss"))
                ' Both adjustments are reset to zero, so cases below that set nothing leave the
                ' opening width unchanged.
                sngXMinus = 0
                sngXPlus = 0
                If strScreenMountingLocation = "Frame" Then
                    If CC_IsFoldingDoorOrWindow(oWindow) Then
                        ' Frame mounting on folding units trims 1.0625 from each side. The height
                        ' deduction depends on the kit and on whether the sill answer contains
                        ' Recessed.
                        sngXMinus = -(1 + 1 / 16)
                        sngXPlus = -(1 + 1 / 16)
                        If strScreenType = "Brio T-Kit" Then
                            If strDoorSill.Contains("Recessed") Then
                                ' Each kit has a recessed and a non-recessed deduction, and the
                                ' non-recessed one is larger by 2.25 or 2.28125: 0.276 against
                                ' 2.526, 1.0625 against 3.3125, 1.65625 against 3.9375.
                                sngReturnHeight = sngOSMHeight - 0.276
                            Else
                                sngReturnHeight = sngOSMHeight - 2.526
                            End If
                        ElseIf strScreenType = "Brio L-Kit" Then
                            If strDoorSill.Contains("Recessed") Then
                                sngReturnHeight = sngOSMHeight - 1.0625
                            Else
                                sngReturnHeight = sngOSMHeight - 3.3125
                            End If
                        ElseIf strScreenType = "Genius ZigZag" Then
                            If strDoorSill.Contains("Recessed") Then
                                sngReturnHeight = sngOSMHeight - 1.65625
                            Else
                                sngReturnHeight = sngOSMHeight - 3.9375
                            End If
                        End If
                    ElseIf CC_IsMultiSlide(oWindow) Then
                    End If
                Else
                    If CC_IsFoldingDoorOrWindow(oWindow) Then
                        ' Other mounting locations trim the jamb thickness from each side instead
                        ' of a fixed amount.
                        sngXMinus = -sngOrhSoTk
                        sngXPlus = -sngOrhSoTk
                        If strScreenType = "Brio T-Kit" Or strScreenType = "Brio L-Kit" Then
                            If strDoorSill.Contains("Recessed") Then
                                ' Adding a negative constant means a recessed sill deducts less
                                ' than the thickness. With a thickness of 1.5 the height is the
                                ' opening less 0.375, against 2.625 for other sills.
                                sngReturnHeight = sngOSMHeight - (sngOrhSoTk + -1.125)
                            Else
                                sngReturnHeight = sngOSMHeight - (sngOrhSoTk + 1.125)
                            End If
                        ElseIf strScreenType = "Genius ZigZag" Then
                            If strDoorSill.Contains("Recessed") Then
                                ' With a thickness of 1.5, a recessed sill deducts 0.59375 and
                                ' other sills 2.875.
                                sngReturnHeight = sngOSMHeight - (sngOrhSoTk + -0.90625)
                            Else
                                sngReturnHeight = sngOSMHeight - (sngOrhSoTk + 1.375)
                            End If
                        End If
                    ElseIf CC_IsMultiSlide(oWindow) Then
                        ' Multi-slide height is the opening less the jamb thickness. The width
                        ' adjustments depend on the pocket answer and on the first sash width,
                        ' found by leaving the loop after one sash; with no sash the width stays
                        ' 0.
                        sngReturnHeight = (sngOSMHeight - sngOrhSoTk)
                        Dim sngSashWidth As Single = 0
                        For Each sash As AWindow In oWindow.SubUnits.GetByType(SubUnitTypes.Sash)
                            sngSashWidth = sash.Width
                            Exit For
                        Next
                        ' A pocket side trims 3.359375 plus one sash width, and a side without a
                        ' pocket trims the jamb thickness. With pockets on both sides and a sash
                        ' 40 wide, each side trims 43.359375. Any other pocket answer leaves both
                        ' adjustments at zero.
                        Select Case strPocket
                            Case "Pocket on Both Sides"
                                sngXMinus = -(3 + 23 / 64 + sngSashWidth)
                                sngXPlus = -(3 + 23 / 64 + sngSashWidth)
                            Case "Pocket on Left - OSV"
                                sngXMinus = -(3 + 23 / 64 + sngSashWidth)
                                sngXPlus = -sngOrhSoTk
                            Case "Pocket on Right - OSV"
                                sngXMinus = -sngOrhSoTk
                                sngXPlus = -(3 + 23 / 64 + sngSashWidth)
                            Case "No Pocket(s)"
                                sngXMinus = -sngOrhSoTk
                                sngXPlus = -sngOrhSoTk
                        End Select
                    End If
                End If
                ' Single operation: one screen spans the opening plus both signed adjustments.
                ' With frame mounting on a folding unit, an opening 120 wide gives 117.875.
                If strOperation.Contains("Single") Then
                    sngReturnWidth = (sngOSMWidth + sngXMinus + sngXPlus)
                    ' For the extension jamb pocket mounting, an extra length is looked up by
                    ' width in a table named after the jamb thickness, using a column chosen by
                    ' the kit. A kit with no column adds nothing.
                    If strScreenMountingLocation = "Extension Jamb with Pocket" And strOperation.Contains("Single") Then
                        Dim sngIncrementalLength As Single = 0
                        Dim strValueNeed As String = ""
                        If strScreenType = "Brio T-Kit" Or strScreenType = "Brio L-Kit" Then
                            strValueNeed = "30"
                        ElseIf strScreenType = "Genius ZigZag" Then
                            strValueNeed = "47"
                        End If
                        If Not strValueNeed = "" Then
                            ' The lookup is keyed by the width just computed, so it must run after
                            ' the edge adjustments. A non-numeric result leaves the increment at
                            ' 0.
                            Dim strIncrementalLength As String = oWindow.DataAccess.LookupDimAttr("Pleated Retractable Sliding Screen - Pocket Add From XJB w/o Pocket SO (" + sngOrhSoTk.ToString + ")", strValueNeed, sngReturnWidth, 0, pricingRtnCode)
                            If IsNumeric(strIncrementalLength) Then
                                sngIncrementalLength = CSng(strIncrementalLength)
                            End If
                            sngReturnWidth += sngIncrementalLength
                        End If
                    End If
                ElseIf strOperation = "Double" Then
                    ' Double operation splits the span into left and right screens meeting at a
                    ' middle point, by default halfway between the adjusted edges.
                    Dim strScreenDivision As String = GetQuestionCurrentBackEndValue(oWindow, "Hardware-Accessories", "Screen Division")
                    ' sngXMinus is zero or negative, so subtracting it moves the left edge inward,
                    ' and adding sngXPlus moves the right edge inward. StartX 0, EndX 120 and both
                    ' adjustments at -1.0625 give edges 1.0625 and 118.9375 and a middle of 60.
                    Dim sngLeftXPlus As Single = oWindow.StartX - sngXMinus
                    Dim sngRightXMinus As Single = oWindow.EndX + sngXPlus
                    Dim sngMiddleX As Single = (sngLeftXPlus + sngRightXMinus) / 2
                    ' A screen division answer of the form Between Panels n & m moves the meeting
                    ' point to the gap after panel n. The prefix is removed, the rest is split on
                    ' the ampersand, and the first part must be numeric.
                    If strScreenDivision.Contains("Between Panels ") Then
                        Dim strValLeftXPlus As String = Replace(strScreenDivision, "Between Panels ", "")
                        ' Exactly two parts are required; an answer without an ampersand or with
                        ' several keeps the default middle.
                        If Split(strValLeftXPlus, "&").Length = 2 Then
                            Dim strSplited() As String = Split(strValLeftXPlus, "&")
                            strValLeftXPlus = Trim(strSplited(0))
                            If IsNumeric(strValLeftXPlus) Then
                                Dim intPanelNumberFirst As Integer = CType(strValLeftXPlus, Integer)
                                ' Sash sub-units are copied into a list in SubUnits order so they
                                ' can be indexed by panel number.
                                Dim lstDoorSash As New WindowList
                                For Each oWindowS As Window In oWindow.SubUnits.GetByType(SubUnitTypes.Sash)
                                    lstDoorSash.Add(oWindowS)
                                Next
                                ' Panel n is accepted only when it is less than the sash count,
                                ' which keeps index n, the sash after it, inside the list.
                                If intPanelNumberFirst < lstDoorSash.Count Then
                                    For sashNumber As Integer = 0 To lstDoorSash.Count - 1
                                        If intPanelNumberFirst = (sashNumber + 1) Then
                                            If Not lstDoorSash(sashNumber + 1) Is Nothing Then
                                                ' The middle becomes the average of the right edge
                                                ' of sash n and the left edge of sash n + 1,
                                                ' counting from 1; for panels 2 & 3 these are list
                                                ' entries 1 and 2. The loop stops at the first
                                                ' match.
                                                sngMiddleX = (lstDoorSash(sashNumber + 1).StartX + lstDoorSash(sashNumber).EndX) / 2
                                                Exit For
                                            End If
                                        End If
                                    Next
                                End If
                            End If
                        End If
                    End If
                    ' In the example above, the left and right widths are each 58.9375.
                    Dim sngLeftWidth As Single = sngMiddleX - sngLeftXPlus
                    Dim sngRightWidth As Single = sngRightXMinus - sngMiddleX
                    ' Each half gets its own pocket lookup, keyed by its own width, in the same
                    ' table and column as in the single-operation case.
                    If strScreenMountingLocation = "Extension Jamb with Pocket" Then
                        Dim strPocketWidth As String = ""
                        If strScreenType = "Brio T-Kit" Or strScreenType = "Brio L-Kit" Then
                            strPocketWidth = "30"
                        ElseIf strScreenType = "Genius ZigZag" Then
                            strPocketWidth = "47"
                        End If
                        If Not strPocketWidth = "" Then
                            Dim strLeftPocketWidth As String = oWindow.DataAccess.LookupDimAttr("Pleated Retractable Sliding Screen - Pocket Add From XJB w/o Pocket SO (" + sngOrhSoTk.ToString + ")", strPocketWidth, sngLeftWidth, 0, pricingRtnCode)
                            If IsNumeric(strLeftPocketWidth) Then
                                sngLeftWidth += CSng(strLeftPocketWidth)
                            End If
                            Dim strRightPocketWidth As String = oWindow.DataAccess.LookupDimAttr("Pleated Retractable Sliding Screen - Pocket Add From XJB w/o Pocket SO (" + sngOrhSoTk.ToString + ")", strPocketWidth, sngRightWidth, 0, pricingRtnCode)
                            If IsNumeric(strRightPocketWidth) Then
                                sngRightWidth += CSng(strRightPocketWidth)
                            End If

                        End If
                    End If
                    ' For double operation the width is whichever half was requested. Any other
                    ' request, including plain Width, gets the sum of both halves: 117.875 in the
                    ' example above.
                    Select Case strReturnWidthOrHeight
                        Case "Left Width"
                            sngReturnWidth = sngLeftWidth
                        Case "Right Width"
                            sngReturnWidth = sngRightWidth
                        Case Else
                            sngReturnWidth = sngLeftWidth + sngRightWidth
                    End Select
                End If
            End If
        End If
        ' Cross bar locations for stand-alone screens are computed only for an "XBar" request.
        ' This runs after the width and height above because the standard locations are derived
        ' from them.
        If objIsStandAloneScreen AndAlso strReturnWidthOrHeight = "XBar" Then
            Dim sngCustomXBarLoc As Single = 999999
            ' A custom location is used only if its text parses. If it is not numeric,
            ' sngCustomXBarLoc stays at 999999, which passes the greater-than-zero test, so that
            ' value is used; a numeric zero or negative leaves the earlier sentinel.
            If strCrossBarLoc.Contains("Custom") Then
                strSpecialXBarLoc = oWindow.QuestionGroups.Item("Component Parts").Questions.Item("Special Cross Bar Location").CurrentStringValue.ToString
                If IsNumeric(strSpecialXBarLoc) Then sngCustomXBarLoc = CSng(strSpecialXBarLoc)
                If sngCustomXBarLoc > 0 Then
                    sngSpecialXBarLoc = sngCustomXBarLoc
                End If
            End If
            ' strModel is read again from the component parts group, so the model tests in this
            ' section use the component model, not the unit model used above.
            strModel = GetQuestionCurrentBackEndValue(oWindow, "Component Parts", "Model")
            ' The component design answer picks the formula family. Each case then uses half the
            ' computed height or width less a model-specific amount for a Standard location, or
            ' sngSpecialXBarLoc for a Custom one. Any other cross bar answer leaves the sentinel.
            If strComponentDesign.Contains("Double Hung") Then
                If strComponentSeries.Contains("Latitude") Then
                    If Not strModel.Contains("3 1/4") And Not strSubProductName.Contains("3 1/4") Then
                        If strCrossBarLoc.Contains("Standard") Then
                            ' Standard example: a screen 60 high gives 30 - 0.4375 = 29.5625; with
                            ' the 3 1/4 text it gives 29.625.
                            sngReturnXBarLoc = sngReturnHeight / 2 - 7 / 16
                        ElseIf strCrossBarLoc.Contains("Custom") Then
                            sngReturnXBarLoc = sngSpecialXBarLoc
                        End If
                    Else
                        If strCrossBarLoc.Contains("Standard") Then
                            sngReturnXBarLoc = sngReturnHeight / 2 - 3 / 8
                        ElseIf strCrossBarLoc.Contains("Custom") Then
                            sngReturnXBarLoc = sngSpecialXBarLoc
                        End If
                    End If
                ElseIf strComponentSeries.Contains("Windquest") Then
                    If strCrossBarLoc.Contains("Standard") Then
                        sngReturnXBarLoc = sngReturnHeight / 2
                    ElseIf strCrossBarLoc.Contains("Custom") Then
                        sngReturnXBarLoc = sngSpecialXBarLoc
                    End If
                ElseIf blnIsForgentSeries Then
                    If strColor = "Bronze" Or strColor = "Black" Then
                        If strCrossBarLoc.Contains("Standard") Then
                            sngReturnXBarLoc = sngReturnHeight / 2
                        ElseIf strCrossBarLoc.Contains("Custom") Then
                            sngReturnXBarLoc = sngSpecialXBarLoc
                        End If
                    Else
                        If strCrossBarLoc.Contains("Standard") Then
                            sngReturnXBarLoc = sngReturnHeight / 2
                        ElseIf strCrossBarLoc.Contains("Custom") Then
                            sngReturnXBarLoc = sngSpecialXBarLoc
                        End If
                    End If
                ElseIf Not strModel = "Magnum" And Not strModel = "Majesta" And Not strModel = "Old World Classic" And Not strModel = "XL Sterling" Then
                    If strCrossBarLoc.Contains("Standard") Then
                        ' The remaining component models share a deduction of 1.3046875 from half
                        ' the height, so a screen 60 high gives 28.6953125.
                        sngReturnXBarLoc = sngReturnHeight / 2 - (1 + 39 / 128)
                    ElseIf strCrossBarLoc.Contains("Custom") Then
                        sngReturnXBarLoc = sngSpecialXBarLoc
                    End If
                ElseIf strModel = "XL Sterling" Then
                    ' Half the height with the series flag, 0.5 less without it: a screen 60 high
                    ' gives 30 or 29.5.
                    If blnIsHeritageSeries = True Then
                        If strCrossBarLoc.Contains("Standard") Then
                            sngReturnXBarLoc = sngReturnHeight / 2
                        ElseIf strCrossBarLoc.Contains("Custom") Then
                            sngReturnXBarLoc = sngSpecialXBarLoc
                        End If
                    Else
                        If strCrossBarLoc.Contains("Standard") Then
                            sngReturnXBarLoc = sngReturnHeight / 2 - 1 / 2
                        ElseIf strCrossBarLoc.Contains("Custom") Then
                            sngReturnXBarLoc = sngSpecialXBarLoc
                        End If
                    End If
                ElseIf strModel = "Magnum" Then
                    If blnIsHeritageSeries = True Then
                        If strCrossBarLoc.Contains("Standard") Then
                            ' A screen 60 high gives 28.8046875 with the series flag and 28.65625
                            ' without it.
                            sngReturnXBarLoc = sngReturnHeight / 2 - (1 + 25 / 128)
                        ElseIf strCrossBarLoc.Contains("Custom") Then
                            sngReturnXBarLoc = sngSpecialXBarLoc
                        End If
                    Else
                        If strCrossBarLoc.Contains("Standard") Then
                            sngReturnXBarLoc = sngReturnHeight / 2 - (1 + 11 / 32)
                        ElseIf strCrossBarLoc.Contains("Custom") Then
                            sngReturnXBarLoc = sngSpecialXBarLoc
                        End If
                    End If
                ElseIf strModel = "Old World Classic" Then
                    If strCrossBarLoc.Contains("Standard") Then
                        ' A screen 60 high gives 28.6171875.
                        sngReturnXBarLoc = sngReturnHeight / 2 - (1 + 49 / 128)
                    ElseIf strCrossBarLoc.Contains("Custom") Then
                        sngReturnXBarLoc = sngSpecialXBarLoc
                    End If
                ElseIf strModel = "Majesta" Then
                    ' Both component series give half the height for a standard location; any
                    ' other component series leaves the sentinel.
                    If strComponentSeries.Contains("Heritage") Then
                        If strCrossBarLoc.Contains("Standard") Then
                            sngReturnXBarLoc = sngReturnHeight / 2
                        ElseIf strCrossBarLoc.Contains("Custom") Then
                            sngReturnXBarLoc = sngSpecialXBarLoc
                        End If
                    ElseIf strComponentSeries.Contains("Ultra") Then
                        If strCrossBarLoc.Contains("Standard") Then
                            sngReturnXBarLoc = sngReturnHeight / 2
                        ElseIf strCrossBarLoc.Contains("Custom") Then
                            sngReturnXBarLoc = sngSpecialXBarLoc
                        End If
                    End If

                End If
            ElseIf strComponentDesign.Contains("Single Hung") Then
                Dim sngGlassSubAssemblyHeight As Single = 9999999
                Dim sngVentGlassSubAssemblyWidth As Single = 9999999
                Dim sngVentGlassSubAssemblyHeight As Single = 9999999
                Dim ParentUnitGSAList As WindowList = GetGlassSubAssemblies(oWindow)
                If Not strModel = "Magnum" And Not strModel = "Majesta" And Not strModel = "Old World Classic" Then
                    Dim blnIsDHNoisingScreenChannel As Boolean = CC_IsDHNosingWithScreenChannel(oWindow)
                    ' With the nosing channel the bar sits at half the height, and without it
                    ' 0.625 lower: a screen 60 high gives 30 or 29.375.
                    If blnIsDHNoisingScreenChannel Then
                        If strCrossBarLoc.Contains("Standard") Then
                            sngReturnXBarLoc = sngReturnHeight / 2
                        ElseIf strCrossBarLoc.Contains("Custom") Then
                            sngReturnXBarLoc = sngSpecialXBarLoc
                        End If
                    Else
                        If strCrossBarLoc.Contains("Standard") Then
                            sngReturnXBarLoc = sngReturnHeight / 2 - (4 / 8 + 1 / 8)
                        ElseIf strCrossBarLoc.Contains("Custom") Then
                            sngReturnXBarLoc = sngSpecialXBarLoc
                        End If
                    End If
                ElseIf strModel = "Magnum" Then
                    If blnIsHeritageSeries Then
                        If strCrossBarLoc.Contains("Standard") Then
                            ' A screen 60 high gives 28.5078125 with the series flag and 28.65625
                            ' without it.
                            sngReturnXBarLoc = sngReturnHeight / 2 - (1 + 63 / 128)
                        ElseIf strCrossBarLoc.Contains("Custom") Then
                            sngReturnXBarLoc = sngSpecialXBarLoc
                        End If
                    Else
                        If strCrossBarLoc.Contains("Standard") Then
                            sngReturnXBarLoc = sngReturnHeight / 2 - (1 + 11 / 32)
                        ElseIf strCrossBarLoc.Contains("Custom") Then
                            sngReturnXBarLoc = sngSpecialXBarLoc
                        End If
                    End If
                ElseIf strModel = "Old World Classic" Then
                    If strCrossBarLoc.Contains("Standard") Then
                        sngReturnXBarLoc = sngReturnHeight / 2 - (1 + 49 / 128)
                    ElseIf strCrossBarLoc.Contains("Custom") Then
                        sngReturnXBarLoc = sngSpecialXBarLoc
                    End If
                ElseIf strModel = "Majesta" Then
                    If strComponentSeries.Contains("Heritage") Then
                        If strCrossBarLoc.Contains("Standard") Then
                            ' For this model the standard location is above the midpoint: a screen
                            ' 60 high gives 31.0078125 for the first component series and 31.03125
                            ' for the second.
                            sngReturnXBarLoc = sngReturnHeight / 2 + (1 + 1 / 128)
                        ElseIf strCrossBarLoc.Contains("Custom") Then
                            sngReturnXBarLoc = sngSpecialXBarLoc
                        End If
                    ElseIf strComponentSeries.Contains("Ultra") Then
                        If strCrossBarLoc.Contains("Standard") Then
                            sngReturnXBarLoc = sngReturnHeight / 2 + (1 + 1 / 32)
                        ElseIf strCrossBarLoc.Contains("Custom") Then
                            sngReturnXBarLoc = sngSpecialXBarLoc
                        End If
                    End If

                End If
            ElseIf strComponentSeries.Contains("Forgent") And strComponentDesign.Contains("Sliding Window") Then
                If strColor = "Bronze" Or strColor = "Black" Then
                    If strCrossBarLoc.Contains("Standard") Then
                        sngReturnXBarLoc = sngReturnWidth / 2
                    ElseIf strCrossBarLoc.Contains("Custom") Then
                        sngReturnXBarLoc = sngSpecialXBarLoc
                    End If
                Else
                    If strCrossBarLoc.Contains("Standard") Then
                        sngReturnXBarLoc = sngReturnWidth / 2
                    ElseIf strCrossBarLoc.Contains("Custom") Then
                        sngReturnXBarLoc = sngSpecialXBarLoc
                    End If
                End If
            ElseIf strComponentDesign.Contains("Double Slider") Then
                ' Every series case here gives half the height for a standard location.
                If strComponentSeries.Contains("Latitude") Then
                    If Not strModel.Contains("3 1/4") Then
                        If strCrossBarLoc.Contains("Standard") Then
                            sngReturnXBarLoc = sngReturnHeight / 2
                        ElseIf strCrossBarLoc.Contains("Custom") Then
                            sngReturnXBarLoc = sngSpecialXBarLoc
                        End If
                    Else
                        If strCrossBarLoc.Contains("Standard") Then
                            sngReturnXBarLoc = sngReturnHeight / 2
                        ElseIf strCrossBarLoc.Contains("Custom") Then
                            sngReturnXBarLoc = sngSpecialXBarLoc
                        End If
                    End If
                ElseIf strComponentSeries.Contains("Windquest") Then
                    If strCrossBarLoc.Contains("Standard") Then
                        sngReturnXBarLoc = sngReturnHeight / 2
                    ElseIf strCrossBarLoc.Contains("Custom") Then
                        sngReturnXBarLoc = sngSpecialXBarLoc
                    End If
                Else
                    If strCrossBarLoc.Contains("Standard") Then
                        sngReturnXBarLoc = sngReturnHeight / 2
                    ElseIf strCrossBarLoc.Contains("Custom") Then
                        sngReturnXBarLoc = sngSpecialXBarLoc
                    End If
                End If
            ElseIf strComponentDesign.Contains("Single Slider") Then
                ' Single sliders also use half the screen width for a standard location.
                If strCrossBarLoc.Contains("Standard") Then
                    sngReturnXBarLoc = sngReturnWidth / 2
                ElseIf strCrossBarLoc.Contains("Custom") Then
                    sngReturnXBarLoc = sngSpecialXBarLoc
                End If
            End If
        End If


        ' The request string selects which computed value is returned. Comparisons are exact and
        ' case-sensitive, and any request not listed, including XBar, returns the cross bar
        ' location.
        If strReturnWidthOrHeight = "Width" Then

            Return sngReturnWidth

        ElseIf strReturnWidthOrHeight = "Height" Then

            Return sngReturnHeight

        ElseIf strReturnWidthOrHeight = "Left Width" Or strReturnWidthOrHeight = "Right Width" Then

            ' For double-operation folding and multi-slide screens, sngReturnWidth already holds
            ' the requested half. For every other unit these requests return the ordinary width.
            Return sngReturnWidth

        ElseIf strReturnWidthOrHeight = "Sliding Screen Width" Then

            ' Sliding screen values come only from the exterior door branch; other units return
            ' the 999 sentinel.
            Return sngReturnSlidingScreenWidth

        ElseIf strReturnWidthOrHeight = "Sliding Screen Height" Then

            Return sngReturnSlidingScreenHeight

        ElseIf strReturnWidthOrHeight = "Swinging Screen Width" Then

            ' Swinging values are set by the push-out and exterior door branches; every other unit
            ' returns 999.
            Return sngReturnSwingingScreenWidth

        ElseIf strReturnWidthOrHeight = "Swinging Screen Height" Then

            Return sngReturnSwingingScreenHeight

        ElseIf strReturnWidthOrHeight = "Head Offset" Then

            ' This is zero except for the one radius-head casement case that sets it.
            Return sngReturnHeadOffset

        Else

            ' The fallback returns the cross bar location, either set by a unit branch or the
            ' stand-alone section, 0 for the triple sliders that clear it, or the 9999999
            ' sentinel.
            Return sngReturnXBarLoc


        End If

    End Function

#End Region

End Class
