' Boolean product-configuration predicates for a window, all shared functions on the partial
' CSSharedFunctions class, that read the current answers of the window and its relatives and never
' change them. Many climb the ParentWindow chain to the top-level product window and read that
' product's question answers through GetQuestionCurrentBackEndValue. Others read the parent
' windowset's name, its layout questions, or the quote above it. CC_PurchasedExteriorPDL is the
' largest: it chains product line, operation family, brand, sash material, grille application,
' shape, unit type, grille pattern, bar tape colour, exterior finish, bar sizes and lite counts,
' and many of those tests are the other predicates here. Each function returns False for a null
' window, and no state is shared between calls.
Imports System.Math
Imports TormeVex.ReportsManagement.Results
Imports ZALDETIA.DataAccessInterface
Imports TormeVex.ProductionTracking
Imports TormeVex
Imports TormeVex.ReportsManagement
Imports ZALDETIA.Interface
Imports ZALDETIA.WindowClassLibrary.WindowExtensions
Imports ZALDETIA.WindowClassLibrary

Partial Public Class CSSharedFunctions
    Inherits WeltaRia.VSAPKLibrary

#Region "API Methods"
    ''' <summary>
    ''' Does the product qualify for purchased exterior performance divided lites?
    ''' </summary>
    ''' <param name="oWindow"></param>
    ''' <returns>boolean</returns>
    ''' <remarks></remarks>
    Public Shared Function CC_PurchasedExteriorPDL(ByVal oWindow As WeltaRia.Window) As Boolean
        ' A null window skips the whole nest and reaches the ExitFunction label. The only True
        ' return is at the bottom of the nest, so every failed condition on the way also ends in
        ' False.
        If Not oWindow Is Nothing Then
            'Always look at parent product
            Dim oProductWindow As WeltaRia.Window = oWindow
            ' Walk up to the topmost window so that brand, sash material, grille application and
            ' pattern come from the product, not from a child sash or panel. oWindow itself is
            ' still used below for the shape, the first glass's questions and the finish colour
            ' lookup.
            Do While Not oProductWindow.ParentWindow Is Nothing
                oProductWindow = oProductWindow.ParentWindow
            Loop
            ' The product window must carry a user object with a user name before any rule is
            ' evaluated; otherwise the result is False.
            If Not oProductWindow.UserObject Is Nothing Then
                If Not oProductWindow.UserObject.UserName Is Nothing Then
                    ' Vinyl products are excluded before any product-line rule is tried.
                    If Not CC_IsVinyl(oProductWindow) Then
                        ' blnIsValid holds the outcome of the product-line, operation-family,
                        ' brand and sash-material rules. Everything after that block runs only
                        ' when it ends up True. The two lite counts are set later, once the grille
                        ' pattern is known.
                        Dim blnIsValid As Boolean = False
                        Dim fltNumberWide As Single
                        Dim fltNumberHigh As Single
                        ' Only these three product lines can qualify; any other line leaves
                        ' blnIsValid False and the function returns False.
                        If CC_IsHeritage(oProductWindow) Or CC_IsUltra(oProductWindow) Or CC_IsVistaLuxe(oProductWindow) Then
                            ' Brand comes from the Unit group's Model question and sash material
                            ' from its Sash Material question. Both are only compared against
                            ' fixed literals in the family branches below.
                            Dim strBrand As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(oProductWindow, "Unit", "Model", , "")
                            Dim strSashMaterial As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(oProductWindow, "Unit", "Sash Material", , "")
                            ' The family branches are tried in this order, and only the first
                            ' matching family is evaluated. For the casement family, Heritage
                            ' qualifies with any sash material, Ultra only when the sash material
                            ' is anything but "Clad", and VistaLuxe only when the server setting
                            ' is Dev or Test.
                            If CC_IsCasement(oProductWindow) Or CC_IsAwning(oProductWindow) Or CC_IsFrenchCasement(oProductWindow) Or CC_IsCasementAwningPicture(oProductWindow) Or CC_IsCasementAwningTransom(oProductWindow) Or CC_IsCasementBay(oProductWindow) Or CC_IsCasementBow(oProductWindow) Then
                                'Applies to Casement, Awning, and French Casement and related products (Awning/Picture, Casement/Awning Transom, Casement Bay/Bow)

                                If CC_IsHeritage(oProductWindow) Or (CC_IsUltra(oProductWindow) And strSashMaterial <> "Clad") Then
                                    blnIsValid = True
                                ElseIf CC_IsVistaLuxe(oProductWindow) And (CC_IsUserOnDevServer(oProductWindow) Or CC_IsUserOnTestServer(oProductWindow)) Then
                                    blnIsValid = True
                                End If
                            ElseIf CC_IsDoubleHung(oProductWindow) Or CC_IsSingleHung(oProductWindow) Or CC_IsDoubleSingleHungStudio(oProductWindow) Or CC_IsDoubleSingleHungTransom(oProductWindow) Or CC_IsDoubleHungBay(oProductWindow) Or CC_IsSingleHungBay(oProductWindow) Or CC_IsDoubleSlider(oProductWindow) Or CC_IsTripleSlider(oProductWindow) Or CC_IsSashKit(oProductWindow) Or CC_IsPocketWindow(oProductWindow) Then
                                'Applies to Sterling DHs, SHs, Studios, Slider, Sash Kits, and Pocket Windows

                                If strBrand = "Sterling" Or strBrand = "XL Sterling" Or (strBrand = "Traditional" And CC_IsHeritage(oProductWindow)) Then
                                    ' For hung, slider, sash kit and pocket products the brand
                                    ' decides. "Sterling" and "XL Sterling" qualify under any of
                                    ' the three lines, and "Traditional" only under Heritage; for
                                    ' example, a Traditional Ultra double hung stays invalid.
                                    blnIsValid = True
                                End If

                            ElseIf CC_IsSlidingDoor(oProductWindow) Then
                                'Applies to Sliding Doors and Pocket/Bi-Pass Doors

                                If CC_IsHeritage(oProductWindow) Or (CC_IsUltra(oProductWindow) And strSashMaterial <> "Clad") Then
                                    ' For sliding doors, a Heritage unit, or an Ultra unit whose
                                    ' sash material is not "Clad", qualifies only when the server
                                    ' setting is Dev or Test.
                                    If CC_IsUserOnDevServer(oProductWindow) Or CC_IsUserOnTestServer(oProductWindow) Then
                                        blnIsValid = True
                                    End If
                                ElseIf CC_IsVistaLuxe(oProductWindow) And (CC_IsUserOnDevServer(oProductWindow) Or CC_IsUserOnTestServer(oProductWindow)) Then
                                End If
                            ElseIf CC_IsExteriorDoor(oProductWindow) Then
                                'Applies to Single/Double Hinged, Patio 2/3/4panel, French 2/3/4panel, Patio Door Units

                                If CC_IsHeritage(oProductWindow) Or CC_IsUltra(oProductWindow) Then
                                    ' For exterior doors, Heritage or Ultra need Wood or Extruded
                                    ' sash material and any brand but "Craftsman". For example, an
                                    ' Ultra door with Extruded sash and brand Craftsman stays
                                    ' invalid.
                                    If (strSashMaterial = "Wood" Or strSashMaterial = "Extruded") And strBrand <> "Craftsman" Then
                                        blnIsValid = True
                                    End If
                                ElseIf CC_IsVistaLuxe(oProductWindow) And (CC_IsUserOnDevServer(oProductWindow) Or CC_IsUserOnTestServer(oProductWindow)) Then
                                End If
                            End If
                        End If
                        ' From here on, the grille, shape, unit-type and lite-layout rules apply
                        ' in the same way to every family that passed.
                        If blnIsValid = True Then
                            'CRF 909 - Only window shape "Standard" applies
                            If CSSharedFunctions.GetGrilleAppBackEndValue(oProductWindow.Grilleapp) = "Performance Divided Lites" Then
                                ' The shape is taken from the window that was passed in, not from
                                ' the product. A non-Standard child window therefore returns False
                                ' even when its product qualifies.
                                If oWindow.Shape = WeltaRia.WindowTypes.Standard Then

                                    ' The unit type decides whether a complete unit or a sash-only
                                    ' order is being priced.
                                    Dim strWindowUnitType As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(oProductWindow, "Unit", "Unit Type", , "")

                                    ' For field-service products the same choice is answered under
                                    ' Replacement Item, so that answer overrides the Unit Type
                                    ' value.
                                    If CC_IsFieldService(oProductWindow) Then
                                        strWindowUnitType = CSSharedFunctions.GetQuestionCurrentBackEndValue(oProductWindow, "Unit", "Replacement Item", , "")
                                    End If

                                    ' Only "Complete Unit" and "Sash Only" continue; any other
                                    ' answer returns False.
                                    If strWindowUnitType = "Complete Unit" Or strWindowUnitType = "Sash Only" Then
                                        ' "Colonial" is an exact match while "Marginal" is a
                                        ' substring match. A ladder pattern therefore reaches the
                                        ' ladder check below only if its display name also
                                        ' contains Marginal.
                                        If oProductWindow.Grillepattern.DisplayName = "Colonial" Or oProductWindow.Grillepattern.DisplayName.Contains("Marginal") Then
                                            ' The bar tape colour comes from the
                                            ' ReturnPDLBarTapeColor custom string. Any colour
                                            ' other than "Black" jumps straight to ExitFunction.
                                            Dim strPDLColor As String = CustomString("ReturnPDLBarTapeColor", Nothing, oProductWindow)
                                            If strPDLColor = "Black" Then
                                                ' For ladder patterns the first glass's Ladder Count
                                                ' must be "Single". If that question is missing or
                                                ' unanswered, the check is skipped and evaluation
                                                ' continues.
                                                If oProductWindow.Grillepattern.DisplayName.Contains("Ladder") Then
                                                    If Not oWindow.glass(0).Questions("Ladder Count") Is Nothing Then
                                                        If Not oWindow.glass(0).Questions("Ladder Count").CurrentAnswer Is Nothing Then
                                                            Dim strLadderCount As String = oWindow.glass(0).Questions("Ladder Count").CurrentAnswer.DisplayName.ToString
                                                            If strLadderCount <> "Single" Then
                                                                GoTo ExitFunction
                                                            End If
                                                        End If
                                                    End If
                                                End If
                                            Else
                                                GoTo ExitFunction
                                            End If
                                            ' The exterior finish colour is upper-cased, so the
                                            ' colour list below is matched whatever case the
                                            ' description uses. The material value is compared as
                                            ' returned. The lookup runs once for each of the two
                                            ' properties, with the same arguments.
                                            Dim strPDLMaterialColor As Object = CSSharedFunctions.GetSpeciesFinishColorDescription(oWindow, "Performance Divided Lites", "Exterior", True).Color.ToUpper
                                            Dim strPDLMaterialDW As Object = CSSharedFunctions.GetSpeciesFinishColorDescription(oWindow, "Performance Divided Lites", "Exterior", True).DW_Material
                                            ' Bar size, second bar size and exterior bar profile
                                            ' are all read from the product's grille application,
                                            ' not from the child window.
                                            Dim strPDLBarSize As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(oProductWindow.Grilleapp.Questions("Bar Size"))
                                            Dim strSecondBarSize As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(oProductWindow.Grilleapp.Questions("Second Bar Size"))
                                            Dim strPDLBarProfileExterior As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(oProductWindow.Grilleapp.Questions("Bar Profile - Exterior"))
                                            ' Both counts start at zero, so a pattern that is
                                            ' neither Colonial, Ladder nor Marginal cannot pass
                                            ' the final "more than one" test.
                                            fltNumberWide = 0
                                            fltNumberHigh = 0
                                            ' Colonial and any Ladder pattern, including a
                                            ' Marginal ladder, take their counts from the first
                                            ' glass of the passed window. A missing glass or
                                            ' question leaves that count at 0, which fails the
                                            ' final test.
                                            If oProductWindow.Grillepattern.DisplayName = "Colonial" Or oProductWindow.Grillepattern.DisplayName.Contains("Ladder") Then

                                                If Not oWindow.glass(0) Is Nothing Then
                                                    If Not oWindow.glass(0).Questions("Number Wide") Is Nothing Then
                                                        fltNumberWide = oWindow.glass(0).Questions("Number Wide").CurrentFloatValue
                                                    End If
                                                    If Not oWindow.glass(0).Questions("Number High") Is Nothing Then
                                                        fltNumberHigh = oWindow.glass(0).Questions("Number High").CurrentFloatValue
                                                    End If
                                                End If

                                            ElseIf oProductWindow.Grillepattern.DisplayName.Contains("Marginal") Then
                                                ' A Marginal pattern that is not a ladder is treated
                                                ' as 3 wide by 3 high, so it always passes the
                                                ' lite-count test.
                                                fltNumberWide = 3
                                                fltNumberHigh = 3
                                            End If
                                            ' The exterior material must be Aluminum and the
                                            ' upper-cased colour must be one of the nine listed
                                            ' names; any other colour returns False.
                                            If strPDLMaterialDW = "Aluminum" And (strPDLMaterialColor = "ULTRA PURE WHITE" Or strPDLMaterialColor = "EPOXY PRIMER" Or strPDLMaterialColor = "COAL BLACK" Or strPDLMaterialColor = "ABALONE" Or strPDLMaterialColor = "TRUFFLE" Or strPDLMaterialColor = "ONYX" Or strPDLMaterialColor = "MIDNIGHT" Or strPDLMaterialColor = "RUSTIC" Or strPDLMaterialColor = "CLOUD") Then
                                                ' Two bar combinations are accepted: Beveled at 7/8"
                                                ' or 1 1/8", and Square (S4S) at 5/8" or 7/8".
                                                ' Second Bar Size must also be "None". For example,
                                                ' 7/8" Beveled passes, while 5/8" Beveled fails
                                                ' because 5/8" is only accepted with the Square
                                                ' profile.
                                                If (((strPDLBarSize = "7/8""" Or strPDLBarSize = "1 1/8""") And strPDLBarProfileExterior = "Beveled") Or ((strPDLBarSize = "5/8""" Or strPDLBarSize = "7/8""") And strPDLBarProfileExterior = "Square (S4S)")) And strSecondBarSize = "None" Then
                                                    ' Both counts must be strictly greater than one. For
                                                    ' example, 2 wide by 3 high returns True, while 2
                                                    ' wide by 1 high returns False.
                                                    If fltNumberWide > 1 And fltNumberHigh > 1 Then
                                                        Return True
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
' Shared exit, reached by the GoTo statements and by falling out of any failed condition.
ExitFunction:
        Return False
    End Function
    ''' <summary>
    ''' Is this window the only wide?
    ''' </summary>
    ''' <param name="oWindow"></param>
    ''' <returns>boolean</returns>
    ''' <remarks></remarks>
    Public Shared Function CC_IsOneWide(ByVal oWindow As WeltaRia.Window) As Boolean
        ' Both counts default to 0, so a layout question that is absent, or that is skipped, can
        ' never equal the target count.
        Dim intNumberPanelsWide As Single
        Dim intNumberWide As Single
        If Not oWindow Is Nothing Then
            Dim blnIsShopArea As Boolean = False
            Dim oProductWindow As WeltaRia.Window = oWindow
            Do While Not oProductWindow.ParentWindow Is Nothing
                oProductWindow = oProductWindow.ParentWindow
            Loop
            ' Number Wide is consulted only when the top-level product is a window. For doors,
            ' only Number of Panels Wide counts.
            If CC_IsWindow(oProductWindow) Then
                blnIsShopArea = True
            End If
            ' Both layout questions belong to the windowset that directly contains this window. A
            ' window with no parent windowset returns False.
            If Not oWindow.ParentWindowset Is Nothing Then
                If Not oWindow.ParentWindowset.LayoutQuestions("Number of Panels Wide") Is Nothing Then
                    intNumberPanelsWide = oWindow.ParentWindowset.LayoutQuestions("Number of Panels Wide").CurrentFloatValue
                End If
                If Not oWindow.ParentWindowset.LayoutQuestions("Number Wide") Is Nothing And blnIsShopArea = True Then
                    intNumberWide = oWindow.ParentWindowset.LayoutQuestions("Number Wide").CurrentFloatValue
                End If
                ' Either count equal to 1 is enough. For example, a window product with no panels
                ' question and Number Wide = 1 returns True, while a door with Number Wide = 1 and
                ' no panels question returns False.
                If intNumberPanelsWide = 1 Or intNumberWide = 1 Then Return True
            End If
        End If
        Return False
    End Function
    ''' <summary>
    ''' Is this window two wide?
    ''' </summary>
    ''' <param name="oWindow"></param>
    ''' <returns>boolean</returns>
    ''' <remarks></remarks>
    Public Shared Function CC_IsTwoWide(ByVal oWindow As WeltaRia.Window) As Boolean
        ' Same reading as the one-wide check: Number of Panels Wide always, Number Wide only for
        ' window products, both defaulting to 0.
        Dim intNumberPanelsWide As Single
        Dim intNumberWide As Single
        If Not oWindow Is Nothing Then
            Dim blnIsShopArea As Boolean = False
            Dim oProductWindow As WeltaRia.Window = oWindow
            Do While Not oProductWindow.ParentWindow Is Nothing
                oProductWindow = oProductWindow.ParentWindow
            Loop
            If CC_IsWindow(oProductWindow) Then
                blnIsShopArea = True
            End If
            If Not oWindow.ParentWindowset Is Nothing Then
                If Not oWindow.ParentWindowset.LayoutQuestions("Number of Panels Wide") Is Nothing Then
                    intNumberPanelsWide = oWindow.ParentWindowset.LayoutQuestions("Number of Panels Wide").CurrentFloatValue
                End If
                If Not oWindow.ParentWindowset.LayoutQuestions("Number Wide") Is Nothing And blnIsShopArea = True Then
                    intNumberWide = oWindow.ParentWindowset.LayoutQuestions("Number Wide").CurrentFloatValue
                End If
                ' True when either count is exactly 2. The values are Single, so a fractional
                ' answer such as 2.5 matches none of the width checks.
                If intNumberPanelsWide = 2 Or intNumberWide = 2 Then Return True
            End If
        End If
        Return False
    End Function
    ''' <summary>
    ''' Is this window Three wide?
    ''' </summary>
    ''' <param name="oWindow"></param>
    ''' <returns>boolean</returns>
    ''' <remarks></remarks>
    Public Shared Function CC_IsThreeWide(ByVal oWindow As WeltaRia.Window) As Boolean
        ' Same reading as the one-wide and two-wide checks, with unread counts left at 0.
        Dim intNumberPanelsWide As Single
        Dim intNumberWide As Single
        If Not oWindow Is Nothing Then
            Dim blnIsShopArea As Boolean = False
            Dim oProductWindow As WeltaRia.Window = oWindow
            Do While Not oProductWindow.ParentWindow Is Nothing
                oProductWindow = oProductWindow.ParentWindow
            Loop
            If CC_IsWindow(oProductWindow) Then
                blnIsShopArea = True
            End If
            If Not oWindow.ParentWindowset Is Nothing Then
                If Not oWindow.ParentWindowset.LayoutQuestions("Number of Panels Wide") Is Nothing Then
                    intNumberPanelsWide = oWindow.ParentWindowset.LayoutQuestions("Number of Panels Wide").CurrentFloatValue
                End If
                If Not oWindow.ParentWindowset.LayoutQuestions("Number Wide") Is Nothing And blnIsShopArea = True Then
                    intNumberWide = oWindow.ParentWindowset.LayoutQuestions("Number Wide").CurrentFloatValue
                End If
                ' True when either the panel count or, for window products, the Number Wide count
                ' is exactly 3.
                If intNumberPanelsWide = 3 Or intNumberWide = 3 Then Return True
            End If
        End If
        Return False
    End Function
    ''' <summary>
    ''' Is this window Four wide?
    ''' </summary>
    ''' <param name="oWindow"></param>
    ''' <returns>boolean</returns>
    ''' <remarks></remarks>
    Public Shared Function CC_IsFourWide(ByVal oWindow As WeltaRia.Window) As Boolean
        ' Same reading as the other width checks, with unread counts left at 0.
        Dim intNumberPanelsWide As Single
        Dim intNumberWide As Single
        If Not oWindow Is Nothing Then
            Dim blnIsShopArea As Boolean = False
            Dim oProductWindow As WeltaRia.Window = oWindow
            Do While Not oProductWindow.ParentWindow Is Nothing
                oProductWindow = oProductWindow.ParentWindow
            Loop
            If CC_IsWindow(oProductWindow) Then
                blnIsShopArea = True
            End If
            If Not oWindow.ParentWindowset Is Nothing Then
                If Not oWindow.ParentWindowset.LayoutQuestions("Number of Panels Wide") Is Nothing Then
                    intNumberPanelsWide = oWindow.ParentWindowset.LayoutQuestions("Number of Panels Wide").CurrentFloatValue
                End If
                If Not oWindow.ParentWindowset.LayoutQuestions("Number Wide") Is Nothing And blnIsShopArea = True Then
                    intNumberWide = oWindow.ParentWindowset.LayoutQuestions("Number Wide").CurrentFloatValue
                End If
                ' True when either count is exactly 4. Counts above 4 match none of the width
                ' helpers.
                If intNumberPanelsWide = 4 Or intNumberWide = 4 Then Return True
            End If
        End If
        Return False
    End Function
    ''' <summary>
    ''' Is this Multi-Wide Tilt/ Turn window?
    ''' </summary>
    ''' <param name="oWindow"></param>
    ''' <returns>boolean</returns>
    ''' <remarks></remarks>
    Public Shared Function CC_IsMultiWideTiltTurn(ByVal oWindow As WeltaRia.Window) As Boolean
        If Not oWindow Is Nothing Then
            Dim blnIsTiltTurn, blnIsWide2, blnIsWide3, blnIsWide4 As Boolean
            'Always use parent product quesions
            Dim oProductWindow As WeltaRia.Window = oWindow
            Do While Not oProductWindow.ParentWindow Is Nothing
                oProductWindow = oProductWindow.ParentWindow
            Loop
            ' The tilt/turn test and the width tests are all made on the passed window itself.
            ' Each width helper does its own climb to the product to decide whether Number Wide
            ' applies.
            blnIsTiltTurn = CC_IsTiltTurn(oWindow)
            blnIsWide2 = CC_IsTwoWide(oWindow)
            blnIsWide3 = CC_IsThreeWide(oWindow)
            blnIsWide4 = CC_IsFourWide(oWindow)

            ' A tilt/turn unit that is one wide, or wider than four, returns False; only 2, 3 or 4
            ' wide counts.
            If blnIsTiltTurn = True And (blnIsWide2 = True Or blnIsWide3 = True Or blnIsWide4 = True) Then
                Return True
            End If
        End If
        Return False
    End Function
    ''' <summary>
    ''' Is the user on the test server?
    ''' </summary>
    ''' <param name="oWindow"></param>
    ''' <returns>boolean</returns>
    ''' <remarks></remarks>
    Public Shared Function CC_IsUserOnTestServer(ByVal oWindow As WeltaRia.Window) As Boolean
        ' The window only guards against null. Otherwise the result depends solely on the Server
        ' setting, which must equal "Test" exactly, case-sensitively.
        If Not oWindow Is Nothing Then
            Dim blnReturnValue As Boolean = False
            Dim strUserServer As String = CommonConstants.GetMilenixPKSetting(CommonConstants.MilenixPKSetting.Server)
            If Not strUserServer Is Nothing Then
                If strUserServer = "Test" Then
                    blnReturnValue = True
                End If
            End If
            Return blnReturnValue
        End If
        Return False
    End Function
    ''' <summary>
    ''' Is the user on the dev server?
    ''' </summary>
    ''' <param name="oWindow"></param>
    ''' <returns>boolean</returns>
    ''' <remarks></remarks>
    Public Shared Function CC_IsUserOnDevServer(ByVal oWindow As WeltaRia.Window) As Boolean
        ' Same as the test-server check, but the Server setting must equal "Dev" exactly.
        If Not oWindow Is Nothing Then
            Dim blnReturnValue As Boolean = False
            Dim strUserServer As String = CommonConstants.GetMilenixPKSetting(CommonConstants.MilenixPKSetting.Server)
            If Not strUserServer Is Nothing Then
                If strUserServer = "Dev" Then
                    blnReturnValue = True
                End If
            End If
            Return blnReturnValue
        End If
        Return False
    End Function
    ''' <summary>
    ''' Is this window INTERNAL?
    ''' </summary>
    ''' <param name="oWindow"></param>
    ''' <returns>boolean</returns>
    ''' <remarks></remarks>
    Public Shared Function CC_IsInternal(ByVal oWindow As WeltaRia.Window) As Boolean
        ' AndAlso stops a null window before its user object is read. Authorisation for internal
        ' options is then decided from that user object alone.
        Return If(Not oWindow Is Nothing AndAlso IsUserAuthorized_InternalOptions(oWindow.UserObject), True, False)
    End Function
    ''' <summary>
    ''' Is this window A DOOR?
    ''' </summary>
    ''' <param name="oWindow"></param>
    ''' <returns>boolean</returns>
    ''' <remarks>
    ''' </remarks>
    Public Shared Function CC_IsDoor(ByVal oWindow As WeltaRia.Window) As Boolean
        If Not oWindow Is Nothing Then
            Dim strBaseProductType As Object
            Dim blnIsPocketWindow As Boolean
            Dim strProduct As String
            ' A door is a product whose base product type text, or whose Item Information /
            ' Product answer, contains "Door". Pocket windows are never doors, even when one of
            ' those texts matches.
            strBaseProductType = oWindow.BaseProductType.ToString()
            blnIsPocketWindow = CC_IsPocketWindow(oWindow)
            strProduct = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Item Information", "Product")

            If (strBaseProductType.Contains("Door") Or strProduct.Contains("Door")) And Not blnIsPocketWindow Then
                Return True
            Else
                Return False
            End If
        End If
        Return False
    End Function
    ''' <summary>
    ''' Is this window A WINDOW?
    ''' </summary>
    ''' <param name="oWindow"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function CC_IsWindow(ByVal oWindow As WeltaRia.Window) As Boolean
        If Not oWindow Is Nothing Then
            Dim strBaseProductType As Object
            Dim blnIsPocketWindow As Boolean
            strBaseProductType = oWindow.BaseProductType.ToString()
            blnIsPocketWindow = CC_IsPocketWindow(oWindow)
            ' Not binds tighter than Or here. The product is a window when its base product type
            ' text lacks "Door", or when it is a pocket window. The Product answer is not
            ' consulted in this check.
            If Not strBaseProductType.Contains("Door") Or blnIsPocketWindow Then Return True
        End If
        Return False
    End Function
    ''' <summary>
    ''' Are we on the Klear-Vue platform?
    ''' </summary>
    ''' <param name="oWindow"></param>
    ''' <returns>boolean</returns>
    ''' <remarks></remarks>
    Public Shared Function CC_IsKlearVue(ByVal oWindow As WeltaRia.Window) As Boolean
        If Not oWindow Is Nothing Then
            Dim oWidthDimensionControl As WeltaRia.Dimension
            Dim oHeightDimensionControl As WeltaRia.Dimension
            Dim strWidth As String = ""
            Dim strHeight As String = ""
            ' Both the Call Width and Call Height dimensions must exist, and the text of each
            ' current answer must contain "Klear-Vue". An unanswered dimension keeps its initial
            ' value and fails the check.
            oWidthDimensionControl = oWindow.Dimensions("Call Width")
            oHeightDimensionControl = oWindow.Dimensions("Call Height")
            If Not oWidthDimensionControl Is Nothing AndAlso Not oHeightDimensionControl Is Nothing Then
                If Not oWidthDimensionControl.CurrentAnswer Is Nothing Then
                    strWidth = oWidthDimensionControl.CurrentAnswer.ToString
                End If
                If Not oHeightDimensionControl.CurrentAnswer Is Nothing Then
                    strHeight = oHeightDimensionControl.CurrentAnswer.ToString
                End If
                If strWidth.Contains("Klear-Vue") And strHeight.Contains("Klear-Vue") Then Return True
            End If
        End If
        Return False
    End Function
    ''' <summary>
    ''' Is this window an RMA?
    ''' </summary>
    ''' <param name="oWindow"></param>
    ''' <returns>boolean</returns>
    ''' <remarks></remarks>
    Public Shared Function CC_IsRMA(ByVal oWindow As WeltaRia.Window) As Boolean
        If Not oWindow Is Nothing Then
            If Not oWindow.ParentWindowset Is Nothing Then
                If Not oWindow.ParentWindowset.ParentWindowGroup Is Nothing Then
                    If Not oWindow.ParentWindowset.ParentWindowGroup.Quote Is Nothing Then
                        ' The quote is reached through the windowset and then the window group,
                        ' and each link must exist. Only a quote child type of 5 or 1 returns
                        ' True.
                        If oWindow.ParentWindowset.ParentWindowGroup.Quote.ChildType = 5 Or oWindow.ParentWindowset.ParentWindowGroup.Quote.ChildType = 1 Then Return True
                    End If
                End If
            End If
        End If
        Return False
    End Function
    ''' <summary>
    ''' Is this item a CASEMENT/AWNING PICTURE TRANSOM product
    ''' </summary>
    ''' <param name="oWindow"></param>
    ''' <returns>boolean</returns>
    ''' <remarks></remarks>
    Public Shared Function CC_IsCasementTransomPicture(ByVal oWindow As WeltaRia.Window) As Boolean
        If Not oWindow Is Nothing Then
            ' True when either of the two transom or picture combination predicates matches the
            ' window as passed.
            If CC_IsCasementAwningTransom(oWindow) Or CC_IsCasementAwningPicture(oWindow) Then Return True
        End If
        Return False
    End Function
    ''' <summary>
    ''' DOUBLE HUNG and DH/SH PRODUCTS
    ''' </summary>
    ''' <param name="oWindow"></param>
    ''' <returns>boolean</returns>
    ''' <remarks></remarks>
    Public Shared Function CC_IsDoubleHungProduct(ByVal oWindow As WeltaRia.Window) As Boolean
        If Not oWindow Is Nothing Then
            'Always use parent product quesions
            Dim oProductWindow As WeltaRia.Window = oWindow
            Do While Not oProductWindow.ParentWindow Is Nothing
                oProductWindow = oProductWindow.ParentWindow
            Loop
            ' All ten family predicates are evaluated on the top-level product before the test, so
            ' each one runs even after an earlier one is already True.
            Dim blnIsDoubleHung As Boolean = CC_IsDoubleHung(oProductWindow)
            Dim blnIsSingleHung As Boolean = CC_IsSingleHung(oProductWindow)
            Dim blnIsDoubleHungBay As Boolean = CC_IsDoubleHungBay(oProductWindow)
            Dim blnIsSingleHungBay As Boolean = CC_IsSingleHungBay(oProductWindow)
            Dim blnIsDoubleSingleHungStudio As Boolean = CC_IsDoubleSingleHungStudio(oProductWindow)
            Dim blnIsDoubleSlider As Boolean = CC_IsDoubleSlider(oProductWindow)
            Dim blnIsTripleSlider As Boolean = CC_IsTripleSlider(oProductWindow)
            Dim blnIsPocketWindow As Boolean = CC_IsPocketWindow(oProductWindow)
            Dim blnIsDoubleHungStudio As Boolean = CC_IsDoubleHungStudio(oProductWindow)
            Dim blnIsSingleHungStudio As Boolean = CC_IsSingleHungStudio(oProductWindow)

            If blnIsDoubleHung = True _
                Or blnIsPocketWindow = True _
                Or blnIsSingleHung = True _
                Or blnIsDoubleSingleHungStudio = True _
                Or blnIsDoubleSlider = True _
                Or blnIsTripleSlider = True _
                Or blnIsDoubleHungBay = True _
                Or blnIsSingleHungBay = True _
                Or blnIsDoubleHungStudio = True _
                Or blnIsSingleHungStudio = True _
                Then Return True

        End If
        Return False
    End Function
    ''' <summary>
    ''' Is this window A double hung product?
    ''' </summary>
    ''' <param name="oWindow"></param>
    ''' <returns>boolean</returns>
    ''' <remarks></remarks>
    Public Shared Function CC_IsDHProduct(ByVal oWindow As WeltaRia.Window) As Boolean
        If Not oWindow Is Nothing Then
            If Not oWindow.ParentWindowset Is Nothing Then
                ' Decided only by case-sensitive substrings of the parent windowset name, with no
                ' question lookups. For example, a windowset named with "Sash Kit" returns True,
                ' and no windowset means False.
                If oWindow.ParentWindowset.Name.Contains("Double") Or oWindow.ParentWindowset.Name.Contains("Single") Or oWindow.ParentWindowset.Name.Contains("DH/SH") Or oWindow.ParentWindowset.Name.Contains("Slider") Or oWindow.ParentWindowset.Name.Contains("Sash Kit") Or oWindow.ParentWindowset.Name.Contains("Sliding Window") Then Return True
            End If
        End If
        Return False
    End Function
    ''' <summary>
    ''' Is this window A bay?
    ''' </summary>
    ''' <param name="oWindow"></param>
    ''' <returns>boolean</returns>
    ''' <remarks></remarks>
    Public Shared Function CC_IsBay(ByVal oWindow As WeltaRia.Window) As Boolean
        If Not oWindow Is Nothing Then
            If Not oWindow.ParentWindowset Is Nothing Then
                ' The parent windowset name must contain "Bay", case-sensitively; no windowset
                ' means False.
                If oWindow.ParentWindowset.Name.Contains("Bay") Then Return True
            End If
        End If
        Return False
    End Function
    ''' <summary>
    ''' Is this window A DH/SH Vent Product?
    ''' </summary>
    ''' <param name="oWindow"></param>
    ''' <returns>boolean</returns>
    ''' <remarks></remarks>
    Public Shared Function CC_IsDHSHVentProduct(ByVal oWindow As WeltaRia.Window) As Boolean
        If Not oWindow Is Nothing Then
            If Not oWindow.ParentWindowset Is Nothing Then
                ' A name containing "Double" always qualifies. A name containing "Single"
                ' qualifies only without "DH/SH"; for example, "Single DH/SH" returns False.
                If oWindow.ParentWindowset.Name.Contains("Double") Or (oWindow.ParentWindowset.Name.Contains("Single") And Not oWindow.ParentWindowset.Name.Contains("DH/SH")) Then Return True
            End If
        End If
        Return False
    End Function
    ''' <summary>
    ''' Does the window have and insulated glass unit?
    ''' </summary>
    ''' <param name="oWindow"></param>
    ''' <returns>boolean</returns>
    ''' <remarks></remarks>
    Public Shared Function CC_InsulatedGlassUnit(ByVal oWindow As WeltaRia.Window) As Boolean
        If Not oWindow Is Nothing Then
            Dim strSelectedGlassType As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Glass", "Glass")
            ' Only the four listed glass answers count as non-insulated. Any other answer of the
            ' Glass question is treated as an insulated glass unit.
            If strSelectedGlassType <> "Single Glazed" And strSelectedGlassType <> "No Glass - Open for Insulated" And strSelectedGlassType <> "No Glass - Open for Single Glazed" And strSelectedGlassType <> "No Glass" Then Return True
        End If
        Return False
    End Function
    ''' <summary>
    ''' Return boolean on VLID134 being transom 
    ''' </summary>
    ''' <param name="oWindow"></param>
    ''' <returns>boolean</returns>
    ''' <remarks></remarks>
    Public Shared Function CC_IsVLID134Transom(ByVal oWindow As WeltaRia.Window) As Boolean
        If Not oWindow Is Nothing Then
            Dim oZoneQG As WeltaRia.QuestionGroup = oWindow.QuestionGroups("Unit")
            If Not oZoneQG Is Nothing Then
                ' The Profile question of the Unit group must exist, be visible and hold exactly
                ' "VLID134". A hidden Profile question returns False even when it is answered.
                Dim oAluminumGrillQuestion As WeltaRia.Question = oWindow.QuestionGroups("Unit").Questions("Profile")
                If Not oAluminumGrillQuestion Is Nothing Then
                    If oAluminumGrillQuestion.Visible Then
                        If Not oAluminumGrillQuestion.CurrentStringValue Is Nothing Then
                            If oAluminumGrillQuestion.CurrentStringValue.ToString = "VLID134" Then Return True
                        End If
                    End If
                End If
            End If
        End If
        Return False
    End Function
    ''' <summary>
    ''' Return boolean on VLID214 being transom 
    ''' </summary>
    ''' <param name="oWindow"></param>
    ''' <returns>boolean</returns>
    ''' <remarks></remarks>
    Public Shared Function CC_IsVLID214Transom(ByVal oWindow As WeltaRia.Window) As Boolean
        If Not oWindow Is Nothing Then
            Dim oZoneQG As WeltaRia.QuestionGroup = oWindow.QuestionGroups("Unit")
            If Not oZoneQG Is Nothing Then
                ' Same visible-Profile test as the VLID134 check, but matching "VLID214" exactly.
                Dim oAluminumGrillQuestion As WeltaRia.Question = oWindow.QuestionGroups("Unit").Questions("Profile")
                If Not oAluminumGrillQuestion Is Nothing Then
                    If oAluminumGrillQuestion.Visible Then
                        If Not oAluminumGrillQuestion.CurrentStringValue Is Nothing Then
                            If oAluminumGrillQuestion.CurrentStringValue.ToString = "VLID214" Then Return True
                        End If
                    End If
                End If
            End If
        End If
        Return False
    End Function
    ''' <summary>
    ''' Return boolean on VLMDSS being transom 
    ''' </summary>
    ''' <param name="oWindow"></param>
    ''' <returns>boolean</returns>
    ''' <remarks></remarks>
    Public Shared Function CC_IsVLMDSSTransom(ByVal oWindow As WeltaRia.Window) As Boolean
        If Not oWindow Is Nothing Then
            Dim oZoneQG As WeltaRia.QuestionGroup = oWindow.QuestionGroups("Unit")
            If Not oZoneQG Is Nothing Then
                ' Same visible-Profile test as the VLID134 check, but matching "VLMDSS" exactly.
                Dim oAluminumGrillQuestion As WeltaRia.Question = oWindow.QuestionGroups("Unit").Questions("Profile")
                If Not oAluminumGrillQuestion Is Nothing Then
                    If oAluminumGrillQuestion.Visible Then
                        If Not oAluminumGrillQuestion.CurrentStringValue Is Nothing Then
                            If oAluminumGrillQuestion.CurrentStringValue.ToString = "VLMDSS" Then Return True
                        End If
                    End If
                End If
            End If
        End If
        Return False
    End Function
    ''' <summary>
    ''' Return boolean on UID134 being transom 
    ''' </summary>
    ''' <param name="oWindow"></param>
    ''' <returns>boolean</returns>
    ''' <remarks></remarks>
    Public Shared Function CC_IsUID134Transom(ByVal oWindow As WeltaRia.Window) As Boolean
        If Not oWindow Is Nothing Then
            If Not oWindow.QuestionGroups("Unit") Is Nothing Then
                If Not oWindow.QuestionGroups("Unit").Questions("Profile") Is Nothing Then
                    If oWindow.QuestionGroups("Unit").Questions("Profile").Visible Then
                        ' AndAlso stops a null current value before ToString is called. Either
                        ' "UID134" or "URID134" counts as a match.
                        If Not oWindow.QuestionGroups("Unit").Questions("Profile").CurrentStringValue Is Nothing AndAlso (oWindow.QuestionGroups("Unit").Questions("Profile").CurrentStringValue.ToString = "UID134" Or oWindow.QuestionGroups("Unit").Questions("Profile").CurrentStringValue.ToString = "URID134") Then Return True
                    End If
                End If
            End If
        End If
        Return False
    End Function
    ''' <summary>
    ''' Return boolean on UID214 being transom 
    ''' </summary>
    ''' <param name="oWindow"></param>
    ''' <returns>boolean</returns>
    ''' <remarks></remarks>
    Public Shared Function CC_IsUID214Transom(ByVal oWindow As WeltaRia.Window) As Boolean
        If Not oWindow Is Nothing Then
            If Not oWindow.QuestionGroups("Unit") Is Nothing Then
                If Not oWindow.QuestionGroups("Unit").Questions("Profile") Is Nothing Then
                    If oWindow.QuestionGroups("Unit").Questions("Profile").Visible Then
                        ' Same pattern as the UID134 check, accepting "UID214" or "URID214".
                        If Not oWindow.QuestionGroups("Unit").Questions("Profile").CurrentStringValue Is Nothing AndAlso (oWindow.QuestionGroups("Unit").Questions("Profile").CurrentStringValue.ToString = "UID214" Or oWindow.QuestionGroups("Unit").Questions("Profile").CurrentStringValue.ToString = "URID214") Then Return True
                    End If
                End If
            End If
        End If
        Return False
    End Function
    ''' <summary>
    ''' Return boolean if new K Door panels
    ''' </summary>
    ''' <param name="oWindow"></param>
    ''' <returns>boolean</returns>
    ''' <remarks></remarks>
    Public Shared Function CC_IsNewKDoorPanels(ByVal oWindow As WeltaRia.Window) As Boolean
        If Not oWindow Is Nothing Then
            Dim oProductWindow As WeltaRia.Window = oWindow
            Do While Not oProductWindow.ParentWindow Is Nothing
                oProductWindow = oProductWindow.ParentWindow
            Loop
            ' The panel style comes from the top-level product's "Which Panel Styles" answer,
            ' while the user-object check below is made on the passed window.
            Dim strPanelStyle As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(oProductWindow, "Unit", "Which Panel Styles")
            If Not oWindow.UserObject Is Nothing Then
                If Not oWindow.UserObject.UserName Is Nothing Then
                    ' Only the exact style "714FG" marks the new panels, and only when the passed
                    ' window has a user with a user name.
                    If strPanelStyle = "714FG" Then Return True
                End If
            End If
        End If
        Return False
    End Function
    ''' <summary>
    ''' Return boolean if New K Door Steel Panels
    ''' </summary>
    ''' <param name="oWindow"></param>
    ''' <returns>boolean</returns>
    ''' <remarks></remarks>
    Public Shared Function CC_IsNewKDoorSteelPanels(ByVal oWindow As WeltaRia.Window) As Boolean
        If Not oWindow Is Nothing Then
            Dim oProductWindow As WeltaRia.Window = oWindow
            Do While Not oProductWindow.ParentWindow Is Nothing
                oProductWindow = oProductWindow.ParentWindow
            Loop
            Dim strSashMaterial As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(oProductWindow, "Unit", "Sash Material")
            ' The top-level window is passed on, so the panel check's own climb stays on that
            ' window, and its user-object test applies to the product.
            If CC_IsNewKDoorPanels(oProductWindow) Then
                If strSashMaterial = "Steel (Fire Rated)" Then
                    Return True
                End If
            End If
        End If
        Return False
    End Function
    ''' <summary>
    ''' Return boolean if New K Door Price Group A properties are met
    ''' </summary>
    ''' <param name="oWindow"></param>
    ''' <returns>boolean</returns>
    ''' <remarks></remarks>
    Public Shared Function CC_NewKDoorPriceGroupA(ByVal oWindow As WeltaRia.Window) As Boolean
        If Not oWindow Is Nothing Then
            Dim oProductWindow As WeltaRia.Window = oWindow
            Do While Not oProductWindow.ParentWindow Is Nothing
                oProductWindow = oProductWindow.ParentWindow
            Loop
            Dim strPanelType As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(oProductWindow, "Unit", "Panel Type")
            Dim strPanelStyle As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(oProductWindow, "Unit", "Panel Style")
            Dim strPanelGrain As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(oProductWindow, "Unit", "Panel Grain")
            Dim strSashMaterial As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(oProductWindow, "Unit", "Sash Material")
            ' The product must be a new K door panel with "Fiberglass" sash material. Note that
            ' the panel-style test here reads "Panel Style", not "Which Panel Styles".
            If CC_IsNewKDoorPanels(oProductWindow) And strSashMaterial = "Fiberglass" Then
                ' And binds tighter than Or, so this reads as Standard with one of the nine listed
                ' styles, or Rustic with "24PAT". For example, Standard with "10 (Flush Glazed)"
                ' returns True, and Rustic with "1" returns False.
                If strPanelType = "Standard" And (strPanelStyle = "1" Or strPanelStyle = "4" Or strPanelStyle = "10 (Flush Glazed)" Or strPanelStyle = "20" Or strPanelStyle = "21" Or strPanelStyle = "33" Or strPanelStyle = "38" Or strPanelStyle = "60" Or strPanelStyle = "61") Or (strPanelType = "Rustic" And strPanelStyle = "24PAT") Then
                    Return True
                End If
            End If
        End If
        Return False
    End Function
#End Region

End Class
