' Answers named price requests by sending each request name to one calculation helper of this
' class and handing that helper's Single straight back. A call goes through one Case, then a check
' that a window was given, then the setting of the caller's FunctionFound flag, then one helper
' call with the common object and the window. When several requests share one helper, a fixed type
' text is added to that call. Nothing is kept between calls, because each helper reads the
' window's answers and price tables itself. Accessory and hardware helpers such as AstragalPrice,
' SashPloughPrice and DentilShelfPrice belong to this same partial class.
Imports System.Windows.Forms
Imports System.Data.SqlClient
Imports WeltaRia
Imports WeltaRia.VSACommon

Partial Public Class Pricing_JK_2021
    Inherits VSAPKLibrary

#Region "CustomValues -- Pricing"

    ''' <summary>
    ''' Maps a price request name to its calculation and returns the price as Single. A name with no
    ''' Case, or a known name with oWindow Nothing, reaches End Function without a Return, so the
    ''' result is 0. FunctionFound is never set to False here; in those cases it keeps whatever
    ''' value the caller passed in, so callers should clear it before the call.
    ''' </summary>
    Public Function CustomValue(ByVal FunctionName As String, ByVal oCommon As VSACommon, ByVal oWindow As Window, Optional ByRef FunctionFound As Boolean = False) As Single
        ' Select Case stops at the first matching label. A repeated label further down would never
        ' run, so a new request name needs a label of its own. Matching follows the file's Option
        ' Compare setting; under the default binary compare, "returnscreenprice" would not match.
        Select Case FunctionName
            ' FunctionFound is an Optional ByRef parameter. When a caller leaves it out, VB passes
            ' a temporary that is dropped after the call, so that caller has no way to see the
            ' flag.
            Case "ReturnLSUnitHardwarePrice"
                ' Every case has this guard. A known name with no window is not reported as
                ' handled and prices at 0, the same as an unknown name. oCommon is never checked
                ' and goes to the helpers as given.
                If Not oWindow Is Nothing Then
                    ' FunctionFound is set before the helper runs, so a handled name stays marked
                    ' as found even when the helper returns 0.
                    FunctionFound = True
                    ' LSHardwarePrice serves three requests. The text passed here is the only
                    ' argument that differs between them, so it alone decides which of the three
                    ' prices comes back.
                    Dim HardwareType = "Unit Hardware Price"
                    ' The Return inside the If leaves CustomValue at once. Reaching End If
                    ' therefore means oWindow was Nothing, and control falls through to End
                    ' Select.
                    Return LSHardwarePrice(oCommon, oWindow, HardwareType)
                End If
            Case "ReturnLSPanelHardwareChannelPrice"
                If Not oWindow Is Nothing Then
                    FunctionFound = True
                    ' Each Case body is a separate block, so a local declared in it exists only
                    ' there. That is why every case can declare HardwareType or a similar name
                    ' without a clash.
                    Dim HardwareType = "Panel Hardware Channel Price"
                    Return LSHardwarePrice(oCommon, oWindow, HardwareType)
                End If
            Case "ReturnLSPanelWheelsPrice"
                If Not oWindow Is Nothing Then
                    FunctionFound = True
                    Dim HardwareType = "Panel Wheels Price"
                    Return LSHardwarePrice(oCommon, oWindow, HardwareType)
                End If
            ' Each edge pull request calls its own helper with no type text, unlike the hardware
            ' cases above that share one helper.
            Case "ReturnLSEdgePullPriceBase"
                If Not oWindow Is Nothing Then
                    FunctionFound = True
                    Return LSEdgePullPriceBase(oCommon, oWindow)
                End If
            Case "ReturnLSEdgePullPriceOne"
                If Not oWindow Is Nothing Then
                    FunctionFound = True
                    Return LSEdgePullPriceOne(oCommon, oWindow)
                End If
            Case "ReturnLSEdgePullPriceTwo"
                If Not oWindow Is Nothing Then
                    FunctionFound = True
                    Return LSEdgePullPriceTwo(oCommon, oWindow)
                End If
            Case "ReturnLSPanelEdgePullPrice"
                If Not oWindow Is Nothing Then
                    FunctionFound = True
                    Return LSPanelEdgePullPrice(oCommon, oWindow)
                End If
            Case "ReturnLSPanelCollectionPrice"
                If Not oWindow Is Nothing Then
                    FunctionFound = True
                    Return LSPanelCollectionPrice(oCommon, oWindow)
                End If
            Case "ReturnLSFingerPullPrice"
                If Not oWindow Is Nothing Then
                    FunctionFound = True
                    Return LSFingerPullPrice(oCommon, oWindow)
                End If
            Case "ReturnLSFixedHandlePrice"
                If Not oWindow Is Nothing Then
                    FunctionFound = True
                    Return LSFixedHandlePrice(oCommon, oWindow)
                End If
            Case "ReturnDoorStrikeColorPrice"
                If Not oWindow Is Nothing Then
                    FunctionFound = True
                    Return DoorStrikeColorPrice(oCommon, oWindow)
                End If
            Case "ReturnMultiPointExtensionPrice"
                If Not oWindow Is Nothing Then
                    FunctionFound = True
                    ' The eight cases from here through the Ashley Norton handle all call
                    ' ExteriorDoorHardwarePrice with the same window and common objects. This text
                    ' is the only thing that tells them apart.
                    Dim ExteriorDoorHardware = "Multi-Point Extension Price"
                    Return ExteriorDoorHardwarePrice(oCommon, oWindow, ExteriorDoorHardware)
                End If
            Case "ReturnMultiPointSpecialHeightPrice"
                If Not oWindow Is Nothing Then
                    FunctionFound = True
                    Dim ExteriorDoorHardware = "Multi-Point Special Height Price"
                    Return ExteriorDoorHardwarePrice(oCommon, oWindow, ExteriorDoorHardware)
                End If
            Case "ReturnHingesPrice"
                If Not oWindow Is Nothing Then
                    FunctionFound = True
                    Dim ExteriorDoorHardware = "Hinges Price"
                    Return ExteriorDoorHardwarePrice(oCommon, oWindow, ExteriorDoorHardware)
                End If
            Case "ReturnFlushboltsPrice"
                If Not oWindow Is Nothing Then
                    FunctionFound = True
                    Dim ExteriorDoorHardware = "Flushbolts Price"
                    Return ExteriorDoorHardwarePrice(oCommon, oWindow, ExteriorDoorHardware)
                End If
            Case "ReturnAstragalGapPrice"
                If Not oWindow Is Nothing Then
                    FunctionFound = True
                    Dim ExteriorDoorHardware = "Astragal Gap Price"
                    Return ExteriorDoorHardwarePrice(oCommon, oWindow, ExteriorDoorHardware)
                End If
            Case "ReturnCenterClosureSealPrice"
                If Not oWindow Is Nothing Then
                    FunctionFound = True
                    Dim ExteriorDoorHardware = "Center Closure Seal Price"
                    Return ExteriorDoorHardwarePrice(oCommon, oWindow, ExteriorDoorHardware)
                End If
            Case "ReturnAstragalMarginCoverPrice"
                If Not oWindow Is Nothing Then
                    FunctionFound = True
                    Dim ExteriorDoorHardware = "Astragal Margin Cover Price"
                    Return ExteriorDoorHardwarePrice(oCommon, oWindow, ExteriorDoorHardware)
                End If
            Case "ReturnDeadlockBorePrice"
                If Not oWindow Is Nothing Then
                    FunctionFound = True
                    Dim ExteriorDoorHardware = "Deadlock Bore Price"
                    Return ExteriorDoorHardwarePrice(oCommon, oWindow, ExteriorDoorHardware)
                End If
            Case "ReturnAshleyNortonHandlePrice"
                If Not oWindow Is Nothing Then
                    FunctionFound = True
                    Dim ExteriorDoorHardware = "Ashley Norton Handle Price"
                    Return ExteriorDoorHardwarePrice(oCommon, oWindow, ExteriorDoorHardware)
                End If
            Case "ReturnNoLockPrice"
                If Not oWindow Is Nothing Then
                    FunctionFound = True
                    Return NoLockPrice(oCommon, oWindow)
                End If
            Case "ReturnOperatingLockingHardwarePrice"
                If Not oWindow Is Nothing Then
                    FunctionFound = True
                    Return OperatingLockingHardwarePrice(oCommon, oWindow)
                End If
            Case "ReturnSlidingWindowFingerPullPrice"
                If Not oWindow Is Nothing Then
                    FunctionFound = True
                    Return SlidingWindowFingerPullPrice(oCommon, oWindow)
                End If
            Case "ReturnHardwareColorPrice"
                If Not oWindow Is Nothing Then
                    FunctionFound = True
                    Return HardwareColorPrice(oCommon, oWindow)
                End If
            Case "ReturnCSAWHingesPrice"
                If Not oWindow Is Nothing Then
                    FunctionFound = True
                    Return CSAWHingesPrice(oCommon, oWindow)
                End If
            ' Jamb requests each have a dedicated helper taking only the common and window
            ' objects. Adding a jamb variant means adding both a Case and a helper.
            Case "ReturnBasicJambPrice"
                If Not oWindow Is Nothing Then
                    FunctionFound = True
                    Return BasicJambPrice(oCommon, oWindow)
                End If
            Case "ReturnExtensionJambPrice"
                If Not oWindow Is Nothing Then
                    FunctionFound = True
                    Return ExtensionJambPrice(oCommon, oWindow)
                End If
            Case "ReturnVivanteExtensionJambPrice"
                If Not oWindow Is Nothing Then
                    FunctionFound = True
                    Return VivanteExtensionJambPrice(oCommon, oWindow)
                End If
            Case "ReturnExtensionJambLooseAppliedPrice"
                If Not oWindow Is Nothing Then
                    FunctionFound = True
                    Return ExtensionJambLooseAppliedPrice(oCommon, oWindow)
                End If
            Case "ReturnKerfJambPrice"
                If Not oWindow Is Nothing Then
                    FunctionFound = True
                    Return KerfJambPrice(oCommon, oWindow)
                End If
            Case "ReturnJambsExactPrice"
                If Not oWindow Is Nothing Then
                    FunctionFound = True
                    Return JambsExactPrice(oCommon, oWindow)
                End If
            Case "ReturnOffsetJambsPrice"
                If Not oWindow Is Nothing Then
                    FunctionFound = True
                    Return OffsetJambsPrice(oCommon, oWindow)
                End If
            Case "ReturnCasingStopsPrice"
                If Not oWindow Is Nothing Then
                    FunctionFound = True
                    Return CasingStopsPrice(oCommon, oWindow)
                End If
            Case "ReturnMullCoversLoosePrice"
                If Not oWindow Is Nothing Then
                    FunctionFound = True
                    Return MullCoversLoosePrice(oCommon, oWindow)
                End If
            Case "ReturnScreenPrice"
                If Not oWindow Is Nothing Then
                    FunctionFound = True
                    ' The nine cases from here through the radius screen share ScreenPrice and
                    ' differ only in this text. Screen color and finish use separate helpers and
                    ' take no text.
                    Dim ScreenType = "Screen Price"
                    Return ScreenPrice(oCommon, oWindow, ScreenType)
                End If
            Case "ReturnAnodizedScreenPrice"
                If Not oWindow Is Nothing Then
                    FunctionFound = True
                    Dim ScreenType = "Anodized Screen Price"
                    Return ScreenPrice(oCommon, oWindow, ScreenType)
                End If
            Case "ReturnScreenPrepPrice"
                If Not oWindow Is Nothing Then
                    FunctionFound = True
                    Dim ScreenType = "Screen Prep Price"
                    Return ScreenPrice(oCommon, oWindow, ScreenType)
                End If
            Case "ReturnNoScreenPrepPrice"
                If Not oWindow Is Nothing Then
                    FunctionFound = True
                    Dim ScreenType = "No Screen Prep Price"
                    Return ScreenPrice(oCommon, oWindow, ScreenType)
                End If
            Case "ReturnUltraScreenPrice"
                If Not oWindow Is Nothing Then
                    FunctionFound = True
                    Dim ScreenType = "Ultra Screen Price"
                    Return ScreenPrice(oCommon, oWindow, ScreenType)
                End If
            Case "ReturnWoodWrapScreenPrice"
                If Not oWindow Is Nothing Then
                    FunctionFound = True
                    Dim ScreenType = "Wood Wrap Screen Price"
                    Return ScreenPrice(oCommon, oWindow, ScreenType)
                End If
            Case "ReturnScreenMeshPrice"
                If Not oWindow Is Nothing Then
                    FunctionFound = True
                    Dim ScreenType = "Screen Mesh Price"
                    Return ScreenPrice(oCommon, oWindow, ScreenType)
                End If
            Case "ReturnScreenAppliedPrice"
                If Not oWindow Is Nothing Then
                    FunctionFound = True
                    Dim ScreenType = "Screen Applied Price"
                    Return ScreenPrice(oCommon, oWindow, ScreenType)
                End If
            Case "ReturnRadiusScreenPrice"
                If Not oWindow Is Nothing Then
                    FunctionFound = True
                    Dim ScreenType = "Radius Screen Price"
                    Return ScreenPrice(oCommon, oWindow, ScreenType)
                End If
            Case "ReturnScreenColorPrice"
                If Not oWindow Is Nothing Then
                    FunctionFound = True
                    Return ScreenColorPrice(oCommon, oWindow)
                End If
            Case "ReturnScreenFinishPrice"
                If Not oWindow Is Nothing Then
                    FunctionFound = True
                    Return ScreenFinishPrice(oCommon, oWindow)
                End If
            Case "ReturnComboPrice"
                If Not oWindow Is Nothing Then
                    FunctionFound = True
                    Return ComboPrice(oCommon, oWindow)
                End If
            Case "ReturnComboScreenMeshPrice"
                If Not oWindow Is Nothing Then
                    FunctionFound = True
                    Return ComboScreenMeshPrice(oCommon, oWindow)
                End If
            Case "ReturnMantelPrice"
                If Not oWindow Is Nothing Then
                    FunctionFound = True
                    Return MantelPrice(oCommon, oWindow)
                End If
            Case "ReturnUnitPackagePrice"
                If Not oWindow Is Nothing Then
                    FunctionFound = True
                    Return UnitPackagePrice(oCommon, oWindow)
                End If
            Case "ReturnWideBlindStopPrice"
                If Not oWindow Is Nothing Then
                    FunctionFound = True
                    Dim WoodJamb = "Wide Blind Stop Price"
                    ' Only oCommon and oWindow reach WideBlindStopPrice; the WoodJamb text is not
                    ' passed.
                    Return WideBlindStopPrice(oCommon, oWindow)
                End If
            ' AstragalPrice reads the Hardware-Accessories answer Astragal Type and returns 0 when
            ' it is blank. Aluminum is tested before Wood, so an answer naming both becomes
            ' Aluminum, and an answer naming neither prices at 0. Only a loose sash is charged, so
            ' any other unit gets 0 here while FunctionFound is still True.
            Case "ReturnAstragalPrice"
                If Not oWindow Is Nothing Then
                    FunctionFound = True
                    ' The sash height comes from CSSharedFunctions.CustomValue with
                    ' CalculateSashOSMHeight and the oCommon passed in here. A height of exactly
                    ' 96 still takes the flat group 68 price; only heights above 96 switch to
                    ' group 69, scaled by the height in feet and rounded. Among AstragalPrice,
                    ' SashPloughPrice, SquareStopsPrice, SaddleFinishPrice, DentilShelfPrice,
                    ' NoWoodTreatmentListPrice and HardwareBacksetPrice, only AstragalPrice uses
                    ' oCommon.
                    Return AstragalPrice(oCommon, oWindow)
                End If
            Case "ReturnPDLPrice"
                If Not oWindow Is Nothing Then
                    FunctionFound = True
                    ' The cases from here through the PDL internal spacer all go to LitePricing.
                    ' Only this text separates PDL, TDL, GIA, lettered lites, species, glass,
                    ' finish, dowel and bar pricing, so two cases given the same text would always
                    ' price the same.
                    Dim WoodGrillePrice = "PDL Price"
                    Return LitePricing(oCommon, oWindow, WoodGrillePrice)
                End If
            Case "ReturnTDLPrice"
                If Not oWindow Is Nothing Then
                    FunctionFound = True
                    Dim WoodGrillePrice = "TDL Price"
                    Return LitePricing(oCommon, oWindow, WoodGrillePrice)
                End If
            Case "ReturnGIAPrice"
                If Not oWindow Is Nothing Then
                    FunctionFound = True
                    Dim WoodGrillePrice = "GIA Price"
                    Return LitePricing(oCommon, oWindow, WoodGrillePrice)
                End If
            Case "ReturnWoodGrillePrice"
                If Not oWindow Is Nothing Then
                    FunctionFound = True
                    Dim WoodGrillePrice = "Wood Grille Price"
                    Return LitePricing(oCommon, oWindow, WoodGrillePrice)
                End If
            Case "ReturnALitesPrice"
                If Not oWindow Is Nothing Then
                    FunctionFound = True
                    Dim WoodGrillePrice = "A Lites Price"
                    Return LitePricing(oCommon, oWindow, WoodGrillePrice)
                End If
            Case "ReturnBLitesPrice"
                If Not oWindow Is Nothing Then
                    FunctionFound = True
                    Dim WoodGrillePrice = "B Lites Price"
                    Return LitePricing(oCommon, oWindow, WoodGrillePrice)
                End If
            Case "ReturnCLitesPrice"
                If Not oWindow Is Nothing Then
                    FunctionFound = True
                    Dim WoodGrillePrice = "C Lites Price"
                    Return LitePricing(oCommon, oWindow, WoodGrillePrice)
                End If
            Case "ReturnDLitesPrice"
                If Not oWindow Is Nothing Then
                    FunctionFound = True
                    Dim WoodGrillePrice = "D Lites Price"
                    Return LitePricing(oCommon, oWindow, WoodGrillePrice)
                End If
            Case "ReturnELitesPrice"
                If Not oWindow Is Nothing Then
                    FunctionFound = True
                    Dim WoodGrillePrice = "E Lites Price"
                    Return LitePricing(oCommon, oWindow, WoodGrillePrice)
                End If
            Case "ReturnFLitesPrice"
                If Not oWindow Is Nothing Then
                    FunctionFound = True
                    Dim WoodGrillePrice = "F Lites Price"
                    Return LitePricing(oCommon, oWindow, WoodGrillePrice)
                End If
            Case "ReturnDiamondLitesPrice"
                If Not oWindow Is Nothing Then
                    FunctionFound = True
                    Dim WoodGrillePrice = "Diamond Lites Price"
                    Return LitePricing(oCommon, oWindow, WoodGrillePrice)
                End If
            Case "ReturnPDLSpeciesPrice"
                If Not oWindow Is Nothing Then
                    FunctionFound = True
                    Dim WoodGrillePrice = "PDL Species Price"
                    Return LitePricing(oCommon, oWindow, WoodGrillePrice)
                End If
            Case "ReturnTDLSpeciesPrice"
                If Not oWindow Is Nothing Then
                    FunctionFound = True
                    Dim WoodGrillePrice = "TDL Species Price"
                    Return LitePricing(oCommon, oWindow, WoodGrillePrice)
                End If
            Case "ReturnWoodGrilleSpeciesPrice"
                If Not oWindow Is Nothing Then
                    FunctionFound = True
                    Dim WoodGrillePrice = "Wood Grille Species Price"
                    Return LitePricing(oCommon, oWindow, WoodGrillePrice)
                End If
            Case "ReturnTDLGlassPrice"
                If Not oWindow Is Nothing Then
                    FunctionFound = True
                    Dim WoodGrillePrice = "TDL Glass Price"
                    Return LitePricing(oCommon, oWindow, WoodGrillePrice)
                End If

            Case "ReturnTDLLitesOver3SqFtPrice"
                If Not oWindow Is Nothing Then
                    FunctionFound = True
                    Dim WoodGrillePrice = "TDL Lites Over 3 Sq Ft Price"
                    Return LitePricing(oCommon, oWindow, WoodGrillePrice)
                End If
            Case "ReturnLiteFinishPrice"
                If Not oWindow Is Nothing Then
                    FunctionFound = True
                    Dim WoodGrillePrice = "Lite Finish Price"
                    Return LitePricing(oCommon, oWindow, WoodGrillePrice)
                End If
            Case "ReturnDowelPrice"
                If Not oWindow Is Nothing Then
                    FunctionFound = True
                    Dim WoodGrillePrice = "Dowel Price"
                    Return LitePricing(oCommon, oWindow, WoodGrillePrice)
                End If
            Case "ReturnSecondBarLitePrice"
                If Not oWindow Is Nothing Then
                    FunctionFound = True
                    ' This text is not the request name without its Return prefix:
                    ' "ReturnSecondBarLitePrice" passes "Second Bar Price". Renaming either one
                    ' does not change the other.
                    Dim WoodGrillePrice = "Second Bar Price"
                    Return LitePricing(oCommon, oWindow, WoodGrillePrice)
                End If
            Case "ReturnWireBrushedLitePrice"
                If Not oWindow Is Nothing Then
                    FunctionFound = True
                    ' The local is named LitePrice, unlike the cases around it, but it plays the
                    ' same role: it is the only argument that separates this request inside
                    ' LitePricing.
                    Dim LitePrice = "Wire Brushed Lite Price"
                    Return LitePricing(oCommon, oWindow, LitePrice)
                End If
            Case "ReturnPDLInternalSpacerPrice"
                If Not oWindow Is Nothing Then
                    FunctionFound = True
                    Dim WoodGrillePrice = "PDL Internal Spacer Price"
                    Return LitePricing(oCommon, oWindow, WoodGrillePrice)
                End If
            Case "ReturnOGEEDirectSetExtensionJambPrice"
                If Not oWindow Is Nothing Then
                    FunctionFound = True
                    Return OGEEDirectSetExtensionJambPrice(oCommon, oWindow)
                End If
            ' SashPloughPrice returns 0 unless a Sash Plough answer exists and its pricing card
            ' stays open. The card closes for vinyl and for any Change Species answer other than
            ' Leave All Pine. It also closes when the unit is none of double hung, single hung,
            ' double slider, triple slider or sash kit, and for several answer combinations. While
            ' the card is open, a complete unit or an upgraded loose sash is priced from the DH-SL
            ' No Plough Add table, keyed by the answer and the window's product type ID.
            Case "ReturnSashPloughPrice"
                If Not oWindow Is Nothing Then
                    FunctionFound = True
                    ' The card also closes when the class's clientInfo has any grouping with
                    ' IntegrationID NSP, so client state rather than the window can zero this
                    ' price. A loose sash without an upgrade is charged only for No Sash Plough;
                    ' its other answers stay at 0.
                    Return SashPloughPrice(oCommon, oWindow)
                End If
            ' SquareStopsPrice charges only a Square Stop Profile answer, and a blank answer
            ' returns 0 before anything else is tested. Push Out models, the Traditional, Sterling
            ' and XL Sterling match profiles, and VistaLuxe units are excluded. Door transoms that
            ' match their door and use a Sash Set frame are excluded too.
            Case "ReturnSquareStopsPrice"
                If Not oWindow Is Nothing Then
                    FunctionFound = True
                    ' When charged, the price is the group 570 entry keyed Yes from the window's
                    ' price book. A lookup of 0 or less comes back as 0.
                    Return SquareStopsPrice(oCommon, oWindow)
                End If
            ' SaddleFinishPrice returns 0 when the Saddle Material answer is None or blank, and
            ' also when Glass Size has no " x " separator. It strips any listed glass line prefix
            ' from the width side and reads both sides with Frac2Num. It then turns them into
            ' lineal feet as twice their sum over 12: if the sides read as 20 and 64, that gives
            ' (84 × 2) / 12 = 14. The group 571 rate for a K-Kron2, KP2 Primed or interior Colored
            ' Prefinish finish is multiplied by that figure and rounded.
            Case "ReturnSaddleFinishPrice"
                If Not oWindow Is Nothing Then
                    FunctionFound = True
                    ' A plastic saddle with a Stained finish adds the group 637 stain price
                    ' divided by the outermost window's group 635 discount. The sum is then scaled
                    ' by a specifier read from a group 359 Attributes row that matches the glass
                    ' size and panel style. With no matching row, CustomValue returns 0 here while
                    ' FunctionFound is True.
                    Return SaddleFinishPrice(oCommon, oWindow)
                End If
            ' NoWoodTreatmentListPrice does no lookup of its own. It passes the window, the
            ' Species-Finish-Color key, the No Wood Treatment List Price question and False to
            ' CSSharedFunctions.ReturnWindowAddonPrice and returns that result.
            Case "ReturnNoWoodTreatmentListPrice"
                If Not oWindow Is Nothing Then
                    FunctionFound = True
                    Return NoWoodTreatmentListPrice(oCommon, oWindow)
                End If
            ' The custom add-on cases run through CustomColorAddon. Each has its own helper and
            ' passes no type text. The request name ends in "AddonPrice" while most helpers drop
            ' "Price"; CustomBarProfileInteriorAddonPrice keeps it.
            Case "ReturnCustomLockAddonPrice"
                If Not oWindow Is Nothing Then
                    FunctionFound = True
                    Return CustomLockAddon(oCommon, oWindow)
                End If
            Case "ReturnCustomDoorHandleTypeAddonPrice"
                If Not oWindow Is Nothing Then
                    FunctionFound = True
                    Return CustomDoorHandleTypeAddon(oCommon, oWindow)
                End If
            Case "ReturnCustomBoreAddonPrice"
                If Not oWindow Is Nothing Then
                    FunctionFound = True
                    Return CustomBoreAddon(oCommon, oWindow)
                End If
            Case "ReturnCustomDeadlockBoreAddonPrice"
                If Not oWindow Is Nothing Then
                    FunctionFound = True
                    Return CustomDeadlockBoreAddon(oCommon, oWindow)
                End If
            Case "ReturnCustomEdgeBoreAddonPrice"
                If Not oWindow Is Nothing Then
                    FunctionFound = True
                    Return CustomEdgeBoreAddon(oCommon, oWindow)
                End If
            Case "ReturnCustomMortiseAddonPrice"
                If Not oWindow Is Nothing Then
                    FunctionFound = True
                    Return CustomMortiseAddon(oCommon, oWindow)
                End If
            Case "ReturnCustomHardwareColorAddonPrice"
                If Not oWindow Is Nothing Then
                    FunctionFound = True
                    Return CustomHardwareColorAddon(oCommon, oWindow)
                End If
            Case "ReturnCustomSashLiftHandleColorAddonPrice"
                If Not oWindow Is Nothing Then
                    FunctionFound = True
                    Return CustomSashLiftHandleColorAddon(oCommon, oWindow)
                End If
            Case "ReturnCustomStrikeAddonPrice"
                If Not oWindow Is Nothing Then
                    FunctionFound = True
                    Return CustomStrikeAddon(oCommon, oWindow)
                End If
            Case "ReturnCustomHingesAddonPrice"
                If Not oWindow Is Nothing Then
                    FunctionFound = True
                    Return CustomHingesAddon(oCommon, oWindow)
                End If
            Case "ReturnCustomHingeColorAddonPrice"
                If Not oWindow Is Nothing Then
                    FunctionFound = True
                    Return CustomHingeColorAddon(oCommon, oWindow)
                End If
            Case "ReturnCustomScreenMeshAddonPrice"
                If Not oWindow Is Nothing Then
                    FunctionFound = True
                    Return CustomScreenMeshAddon(oCommon, oWindow)
                End If
            Case "ReturnCustomBarSizeAddonPrice"
                If Not oWindow Is Nothing Then
                    FunctionFound = True
                    Return CustomBarSizeAddon(oCommon, oWindow)
                End If
            Case "ReturnCustomBarProfileInteriorAddonPrice"
                If Not oWindow Is Nothing Then
                    FunctionFound = True
                    Return CustomBarProfileInteriorAddonPrice(oCommon, oWindow)
                End If
            Case "ReturnCustomColorAddonPrice"
                If Not oWindow Is Nothing Then
                    FunctionFound = True
                    Return CustomColorAddon(oCommon, oWindow)
                End If
            Case "ReturnMultiSlideHardwarePrice"
                If Not oWindow Is Nothing Then
                    FunctionFound = True
                    ' "ReturnMultiSlideHardwarePrice" passes "Multi Slide Center Gear Price", not
                    ' a name built from the request. The handle and edge pull cases below reach
                    ' the same helper with their own text.
                    Dim MultiSlideHardwareType = "Multi Slide Center Gear Price"
                    Return MultiSlideHardwarePrice(oCommon, oWindow, MultiSlideHardwareType)
                End If
            Case "ReturnMultiSlideHandlePrice"
                If Not oWindow Is Nothing Then
                    FunctionFound = True
                    Dim MultiSlideHardwareType = "Multi Slide Handle Price"
                    Return MultiSlideHardwarePrice(oCommon, oWindow, MultiSlideHardwareType)
                End If
            Case "ReturnMultiSlideEdgePullPrice"
                If Not oWindow Is Nothing Then
                    FunctionFound = True
                    Dim MultiSlideHardwareType = "Multi Slide Edge Pull Price"
                    Return MultiSlideHardwarePrice(oCommon, oWindow, MultiSlideHardwareType)
                End If
            Case "ReturnBeveledPanelEdgePrice"
                If Not oWindow Is Nothing Then
                    FunctionFound = True
                    Return BeveledPanelEdgePrice(oCommon, oWindow)
                End If
            Case "ReturnTeutonicDoorHingesPrice"
                If Not oWindow Is Nothing Then
                    FunctionFound = True
                    Return TeutonicDoorHingesPrice(oCommon, oWindow)
                End If
            ' HardwareBacksetPrice prices only the 60 mm Backset answer, from group 25 of the
            ' window's price book, and gives 0 for any other answer or a blank one. It has no
            ' check that the price is positive, so the lookup value is passed back as it stands.
            Case "ReturnHardwareBacksetPrice"
                If Not oWindow Is Nothing Then
                    FunctionFound = True
                    ' Each of the accessory helpers named above takes its price book from
                    ' oWindow.LibraryObject. The same request can therefore price differently for
                    ' windows tied to different libraries.
                    Return HardwareBacksetPrice(oCommon, oWindow)
                End If
            ' The extrusion, Majesta, dentil shelf and pivot door cases follow the same
            ' guard-then-call pattern. Any result the helper gives, including 0, is passed back
            ' unchanged.
            Case "ReturnAluminumExtrusionsPrice"
                If Not oWindow Is Nothing Then
                    FunctionFound = True
                    Return AluminumExtrusionsPrice(oCommon, oWindow)
                End If
            Case "ReturnAluminumExtrusionRadiusListAddonPrice"
                If Not oWindow Is Nothing Then
                    FunctionFound = True
                    Return AluminumExtrusionRadiusListAddon(oCommon, oWindow)
                End If
            Case "ReturnVinylExtrusionsPrice"
                If Not oWindow Is Nothing Then
                    FunctionFound = True
                    Return VinylExtrusionsPrice(oCommon, oWindow)
                End If
            Case "ReturnMajestaHardwarePrice"
                If Not oWindow Is Nothing Then
                    FunctionFound = True
                    Return MajestaHardwarePrice(oCommon, oWindow)
                End If
            ' DentilShelfPrice charges only the Dentil Shelf on Exterior answer. It takes the base
            ' or Fir shelf price from group 637 and adds a stain price when the exterior finish is
            ' Stained. The sum is divided by the outermost window's group 635 discount and
            ' rounded, so a shelf with no stain has only its shelf price divided.
            Case "ReturnDentilShelfPrice"
                If Not oWindow Is Nothing Then
                    FunctionFound = True
                    Return DentilShelfPrice(oCommon, oWindow)
                End If
            ' This is the last label and there is no Case Else. A new request needs its own Case,
            ' which can sit anywhere in the list, plus the helper it calls.
            Case "ReturnPivotDoorLockPullPrice"
                If Not oWindow Is Nothing Then
                    FunctionFound = True
                    Return PivotDoorLockPullPrice(oCommon, oWindow)
                End If
        End Select
    End Function
#End Region
End Class
