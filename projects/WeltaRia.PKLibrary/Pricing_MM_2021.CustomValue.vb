' Turns a pricing-function name into a price for one window by routing it to one of this class's
' pricing helpers, returning the result as a Single. CustomValue is the only entry point. It
' compares the name against fixed literals. For a matching name with a non-null window, it marks
' the call as found and passes the shared VSACommon and Window objects to a helper. Some helpers
' also get a fixed attribute or component string that picks what to price. Nothing is stored
' between calls, so calls may come in any order.
Option Strict Off
Option Explicit On
Imports System.Math
Imports WeltaRia.VBCommonFunctions
Imports WeltaRia.Interface
Imports WeltaRia.CommonLibrary
Imports WeltaRia.WindowClassLibrary
Imports WeltaRia.ClassLibrary
Imports WeltaRia.DataAccessInterface

Partial Public Class Pricing_MM_2021
  Inherits VSAPKLibrary

#Region " Custom Value Function "

  ''' <summary>
  ''' Returns the price for FunctionName, or 0 when nothing is priced. FunctionFound is only ever
  ''' set to True, never reset to False. A caller that omits it, or passes False, can use it to tell
  ''' "no such function or no window" from a real price of 0. A caller that reuses a variable
  ''' already set to True will still see True on a miss. Under Option Strict Off, each helper's
  ''' return value is converted to Single implicitly, so a wider numeric type would be narrowed
  ''' here.
  ''' </summary>
  Public Overloads Function CustomValue(ByVal FunctionName As String, ByVal oCommon As VSACommon, ByVal oWindow As Window, Optional ByRef FunctionFound As Boolean = False) As Single

    ' Matching is by the literal strings below and follows the project's Option Compare setting,
    ' since this file does not set one. A name that matches no Case ends the Select and returns
    ' the Single default of 0, with FunctionFound untouched. Example: "ReturnFoo" gives 0 and
    ' FunctionFound stays False if the caller passed False.
    Select Case FunctionName

#Region "Finish Material"

      ' Every case uses the same three steps in this order: guard against a missing window, mark
      ' the name as found, then return the helper's value. The guard comes before the flag, so a
      ' known name with oWindow Nothing is reported as not found.
      Case "ReturnExteriorFinishPrice"
        ' Exit Function returns the default 0 for Single, with no helper called and no exception
        ' raised for the missing window.
        If oWindow Is Nothing Then Exit Function
        FunctionFound = True
        Return ExteriorFinishPrice(oCommon, oWindow)

      Case "ReturnExteriorFinishFrameOnlyPrice"
        If oWindow Is Nothing Then Exit Function
        FunctionFound = True
        Return ExteriorFinishFrameOnlyPrice(oCommon, oWindow)

      Case "ReturnExteriorFinishSashOnlyPrice"
        If oWindow Is Nothing Then Exit Function
        FunctionFound = True
        Return ExteriorFinishSashOnlyPrice(oCommon, oWindow)

      Case "ReturnMixedColorPrice"
        If oWindow Is Nothing Then Exit Function
        FunctionFound = True
        Return MixedColorPrice(oCommon, oWindow)

      Case "ReturnInteriorFinishPrice"
        If oWindow Is Nothing Then Exit Function
        FunctionFound = True
        ' CC_RunNewInteriorPrefinishPrice picks between the 2020 interior prefinish pricing and
        ' the older per-scope helpers. On the 2020 path, this case and the frame-only and
        ' sash-only cases below all call InteriorFinishPrice2020 with identical arguments. The
        ' whole-unit, frame-only and sash-only split therefore only takes effect on the older
        ' path.
        If CSSharedFunctions.CC_RunNewInteriorPrefinishPrice(oWindow) Then
          Dim i As Integer = GetPriceBookID(oWindow.LibraryObject)
          Return InteriorFinishPrice2020(oCommon, oWindow)
        Else
          Return InteriorFinishPrice(oCommon, oWindow)
        End If

      Case "ReturnInteriorFinishFrameOnlyPrice"
        If oWindow Is Nothing Then Exit Function
        FunctionFound = True
        ' Same selection as the whole-unit interior case. When the 2020 path is chosen, the
        ' frame-only request returns the same value as the whole-unit request, because nothing
        ' tells InteriorFinishPrice2020 that only the frame was asked for.
        If CSSharedFunctions.CC_RunNewInteriorPrefinishPrice(oWindow) Then
          Dim i As Integer = GetPriceBookID(oWindow.LibraryObject)
          Return InteriorFinishPrice2020(oCommon, oWindow)
        Else
          Return InteriorFinishFrameOnlyPrice(oCommon, oWindow)
        End If

      Case "ReturnInteriorFinishSashOnlyPrice"
        If oWindow Is Nothing Then Exit Function
        FunctionFound = True
        ' Sash-only request: InteriorFinishSashOnlyPrice is reached only when the 2020 prefinish
        ' check returns False. Otherwise the same InteriorFinishPrice2020 call as the two cases
        ' above is made.
        If CSSharedFunctions.CC_RunNewInteriorPrefinishPrice(oWindow) Then
          Dim i As Integer = GetPriceBookID(oWindow.LibraryObject)
          Return InteriorFinishPrice2020(oCommon, oWindow)
        Else
          Return InteriorFinishSashOnlyPrice(oCommon, oWindow)
        End If

      ' Unit and head/seat board finish have one helper each. Neither has a 2020 branch, so they
      ' do not depend on CC_RunNewInteriorPrefinishPrice.
      Case "ReturnUnitFinishPrice"
        If oWindow Is Nothing Then Exit Function
        FunctionFound = True
        Return UnitFinishPrice(oCommon, oWindow)

      Case "ReturnHeadSeatBoardFinishPrice"
        If oWindow Is Nothing Then Exit Function
        FunctionFound = True
        Return HeadSeatBoardFinishPrice(oCommon, oWindow)

#End Region

#Region "Wood Species"

      ' From here through the Non Finger Joint region, every case calls
      ' SpeciesNonFingerJointPrice. The cases differ only in the AttributeName string, so that
      ' string alone tells the helper which part to price. Changing a literal changes which
      ' attribute is priced, even when the case name stays the same.
      Case "ReturnStopMaterialPrice"
        If oWindow Is Nothing Then Exit Function
        FunctionFound = True
        ' In Visual Basic each Case block is its own scope, so AttributeName can be declared again
        ' with Dim in every case without a conflict.
        Dim AttributeName As String = "Stop Material"
        Return SpeciesNonFingerJointPrice(oCommon, oWindow, AttributeName)

      Case "ReturnSashMaterialPrice"
        If oWindow Is Nothing Then Exit Function
        FunctionFound = True
        Dim AttributeName As String = "Sash Material"
        Return SpeciesNonFingerJointPrice(oCommon, oWindow, AttributeName)

      Case "ReturnGlazingBeadMaterialPrice"
        If oWindow Is Nothing Then Exit Function
        FunctionFound = True
        Dim AttributeName As String = "Glazing Bead Material"
        Return SpeciesNonFingerJointPrice(oCommon, oWindow, AttributeName)

      Case "ReturnXjmbMaterialPrice"
        If oWindow Is Nothing Then Exit Function
        FunctionFound = True
        Dim AttributeName As String = "Xjmb Material"
        Return SpeciesNonFingerJointPrice(oCommon, oWindow, AttributeName)

      Case "ReturnFrameMaterialPrice"
        If oWindow Is Nothing Then Exit Function
        FunctionFound = True
        Dim AttributeName As String = "Frame Material"
        Return SpeciesNonFingerJointPrice(oCommon, oWindow, AttributeName)

      ' The string passed is "Mull Casing", not a spelled-out form of the case name. The case name
      ' and the attribute string are independent, and only the string reaches the helper.
      Case "ReturnMullCsgMaterialPrice"
        If oWindow Is Nothing Then Exit Function
        FunctionFound = True
        Dim AttributeName As String = "Mull Casing"
        Return SpeciesNonFingerJointPrice(oCommon, oWindow, AttributeName)

      Case "ReturnCasingMaterialPrice"
        If oWindow Is Nothing Then Exit Function
        FunctionFound = True
        Dim AttributeName As String = "Casing Material"
        Return SpeciesNonFingerJointPrice(oCommon, oWindow, AttributeName)

      ' "Basic Jamb", "Blindstop" and "Jamb Filler" are passed without the "Material" suffix that
      ' several other attribute strings carry. Each literal must be kept exactly as written.
      Case "ReturnBasicJambMaterialPrice"
        If oWindow Is Nothing Then Exit Function
        FunctionFound = True
        Dim AttributeName As String = "Basic Jamb"
        Return SpeciesNonFingerJointPrice(oCommon, oWindow, AttributeName)

      Case "ReturnBlindstopMaterialPrice"
        If oWindow Is Nothing Then Exit Function
        FunctionFound = True
        Dim AttributeName As String = "Blindstop"
        Return SpeciesNonFingerJointPrice(oCommon, oWindow, AttributeName)

      Case "ReturnJambFillerMaterialPrice"
        If oWindow Is Nothing Then Exit Function
        FunctionFound = True
        Dim AttributeName As String = "Jamb Filler"
        Return SpeciesNonFingerJointPrice(oCommon, oWindow, AttributeName)

      Case "ReturnInsideHalfHeadJambMaterialPrice"
        If oWindow Is Nothing Then Exit Function
        FunctionFound = True
        Dim AttributeName As String = "Inside Half Head Jamb"
        Return SpeciesNonFingerJointPrice(oCommon, oWindow, AttributeName)

      Case "ReturnScreenMaterialPrice"
        If oWindow Is Nothing Then Exit Function
        FunctionFound = True
        Dim AttributeName As String = "Screen Material"
        Return SpeciesNonFingerJointPrice(oCommon, oWindow, AttributeName)

      Case "ReturnSillNosingMaterialPrice"
        If oWindow Is Nothing Then Exit Function
        FunctionFound = True
        Dim AttributeName As String = "Sill Nosing Material"
        Return SpeciesNonFingerJointPrice(oCommon, oWindow, AttributeName)

      Case "ReturnCladProNosingMaterialPrice"
        If oWindow Is Nothing Then Exit Function
        FunctionFound = True
        Dim AttributeName As String = "Clad Pro Nosing Material"
        Return SpeciesNonFingerJointPrice(oCommon, oWindow, AttributeName)

      Case "ReturnSashExteriorMaterialPrice"
        If oWindow Is Nothing Then Exit Function
        FunctionFound = True
        Dim AttributeName As String = "Sash Exterior Material"
        Return SpeciesNonFingerJointPrice(oCommon, oWindow, AttributeName)

      Case "ReturnBowBayMaterialPrice"
        If oWindow Is Nothing Then Exit Function
        FunctionFound = True
        Dim AttributeName As String = "Bow/Bay Material"
        Return SpeciesNonFingerJointPrice(oCommon, oWindow, AttributeName)

      Case "ReturnBowBayXjmbMaterialPrice"
        If oWindow Is Nothing Then Exit Function
        FunctionFound = True
        Dim AttributeName As String = "Bow/Bay Xjmb Material"
        Return SpeciesNonFingerJointPrice(oCommon, oWindow, AttributeName)

      ' Finish- and cover-related names here, such as nosing cover finish and pocket finish, also
      ' go through the species helper rather than any of the finish helpers above. Only the
      ' attribute string tells them apart from the wood parts.
      Case "ReturnNoInteriorNosingCoverPrice"
        If oWindow Is Nothing Then Exit Function
        FunctionFound = True
        Dim AttributeName As String = "No Interior Nosing Cover"
        Return SpeciesNonFingerJointPrice(oCommon, oWindow, AttributeName)

      Case "ReturnInteriorNosingCoverSpeciesPrice"
        If oWindow Is Nothing Then Exit Function
        FunctionFound = True
        Dim AttributeName As String = "Interior Nosing Cover Species"
        Return SpeciesNonFingerJointPrice(oCommon, oWindow, AttributeName)

      Case "ReturnInteriorNosingCoverFinishPrice"
        If oWindow Is Nothing Then Exit Function
        FunctionFound = True
        Dim AttributeName As String = "Interior Nosing Cover Finish"
        Return SpeciesNonFingerJointPrice(oCommon, oWindow, AttributeName)

      Case "ReturnPocketFinishPrice"
        If oWindow Is Nothing Then Exit Function
        FunctionFound = True
        Dim AttributeName As String = "Pocket Finish"
        Return SpeciesNonFingerJointPrice(oCommon, oWindow, AttributeName)

      Case "ReturnPocketSpeciesPrice"
        If oWindow Is Nothing Then Exit Function
        FunctionFound = True
        Dim AttributeName As String = "Pocket Species"
        Return SpeciesNonFingerJointPrice(oCommon, oWindow, AttributeName)

      Case "ReturnFlushSillExtensionsPrice"
        If oWindow Is Nothing Then Exit Function
        FunctionFound = True
        Dim AttributeName As String = "Flush Sill Extensions"
        Return SpeciesNonFingerJointPrice(oCommon, oWindow, AttributeName)

      Case "ReturnPanelStickingPrice"
        If oWindow Is Nothing Then Exit Function
        FunctionFound = True
        Dim AttributeName As String = "Panel Sticking"
        Return SpeciesNonFingerJointPrice(oCommon, oWindow, AttributeName)

      Case "ReturnSaddleMaterialPrice"
        If oWindow Is Nothing Then Exit Function
        FunctionFound = True
        Dim AttributeName As String = "Saddle Material"
        Return SpeciesNonFingerJointPrice(oCommon, oWindow, AttributeName)

      Case "ReturnJamblinerCoverPrice"
        If oWindow Is Nothing Then Exit Function
        FunctionFound = True
        Dim AttributeName As String = "Jambliner Cover"
        Return SpeciesNonFingerJointPrice(oCommon, oWindow, AttributeName)

#End Region

#Region "Non Finger Joint Material"

      ' Example: FunctionName "ReturnNOFJSillPrice" with a non-null window sets FunctionFound to
      ' True and returns SpeciesNonFingerJointPrice(oCommon, oWindow, "NOFJ Sill"). Each
      ' non-finger-joint string starts with "NOFJ ", which sets it apart from the plain species
      ' strings above for the same parts, such as "Frame Material" and "NOFJ Frame".
      Case "ReturnNOFJSashPrice"
        If oWindow Is Nothing Then Exit Function
        FunctionFound = True
        Dim AttributeName As String = "NOFJ Sash"
        Return SpeciesNonFingerJointPrice(oCommon, oWindow, AttributeName)

      Case "ReturnNOFJFramePrice"
        If oWindow Is Nothing Then Exit Function
        FunctionFound = True
        Dim AttributeName As String = "NOFJ Frame"
        Return SpeciesNonFingerJointPrice(oCommon, oWindow, AttributeName)

      Case "ReturnNOFJHeadJambPrice"
        If oWindow Is Nothing Then Exit Function
        FunctionFound = True
        Dim AttributeName As String = "NOFJ Head Jamb"
        Return SpeciesNonFingerJointPrice(oCommon, oWindow, AttributeName)

      Case "ReturnNOFJSideJambPrice"
        If oWindow Is Nothing Then Exit Function
        FunctionFound = True
        Dim AttributeName As String = "NOFJ Side Jamb"
        Return SpeciesNonFingerJointPrice(oCommon, oWindow, AttributeName)

      Case "ReturnNOFJSillPrice"
        If oWindow Is Nothing Then Exit Function
        FunctionFound = True
        Dim AttributeName As String = "NOFJ Sill"
        Return SpeciesNonFingerJointPrice(oCommon, oWindow, AttributeName)

      Case "ReturnNOFJBlindstopPrice"
        If oWindow Is Nothing Then Exit Function
        FunctionFound = True
        Dim AttributeName As String = "NOFJ Blindstop"
        Return SpeciesNonFingerJointPrice(oCommon, oWindow, AttributeName)

      Case "ReturnNOFJOutsideFillerPrice"
        If oWindow Is Nothing Then Exit Function
        FunctionFound = True
        Dim AttributeName As String = "NOFJ Outside Filler"
        Return SpeciesNonFingerJointPrice(oCommon, oWindow, AttributeName)

      Case "ReturnNOFJCasingPrice"
        If oWindow Is Nothing Then Exit Function
        FunctionFound = True
        Dim AttributeName As String = "NOFJ Casing"
        Return SpeciesNonFingerJointPrice(oCommon, oWindow, AttributeName)

      Case "ReturnNOFJSillNosingPrice"
        If oWindow Is Nothing Then Exit Function
        FunctionFound = True
        Dim AttributeName As String = "NOFJ Sill Nosing"
        Return SpeciesNonFingerJointPrice(oCommon, oWindow, AttributeName)

      Case "ReturnNOFJStilesPrice"
        If oWindow Is Nothing Then Exit Function
        FunctionFound = True
        Dim AttributeName As String = "NOFJ Stiles"
        Return SpeciesNonFingerJointPrice(oCommon, oWindow, AttributeName)

      ' "NOFJ Mull Casing" follows the same pattern as "Mull Casing" above, with the "NOFJ "
      ' prefix added to the unabbreviated string.
      Case "ReturnNOFJMullCsgPrice"
        If oWindow Is Nothing Then Exit Function
        FunctionFound = True
        Dim AttributeName As String = "NOFJ Mull Casing"
        Return SpeciesNonFingerJointPrice(oCommon, oWindow, AttributeName)

      Case "ReturnNOFJScreenPostPrice"
        If oWindow Is Nothing Then Exit Function
        FunctionFound = True
        Dim AttributeName As String = "NOFJ Screen Post"
        Return SpeciesNonFingerJointPrice(oCommon, oWindow, AttributeName)

#End Region

#Region "Glass"

      ' Five case names map to ForgentGlassPrice. Each passes a ComponentName ending in " Price"
      ' that selects the glass component: whole, preserve, base, spacer or impact.
      Case "ReturnForgentGlassPrice"
        If oWindow Is Nothing Then Exit Function
        FunctionFound = True
        Dim ComponentName As String = "Forgent Glass Price"
        Return ForgentGlassPrice(oCommon, oWindow, ComponentName)

      Case "ReturnForgentGlassPreservePrice"
        If oWindow Is Nothing Then Exit Function
        FunctionFound = True
        Dim ComponentName As String = "Forgent Glass Preserve Price"
        Return ForgentGlassPrice(oCommon, oWindow, ComponentName)

      Case "ReturnForgentGlassBasePrice"
        If oWindow Is Nothing Then Exit Function
        FunctionFound = True
        Dim ComponentName As String = "Forgent Glass Base Price"
        Return ForgentGlassPrice(oCommon, oWindow, ComponentName)

      Case "ReturnForgentGlassSpacerPrice"
        If oWindow Is Nothing Then Exit Function
        FunctionFound = True
        Dim ComponentName As String = "Forgent Glass Spacer Price"
        Return ForgentGlassPrice(oCommon, oWindow, ComponentName)

      Case "ReturnForgentGlassImpactPrice"
        If oWindow Is Nothing Then Exit Function
        FunctionFound = True
        Dim ComponentName As String = "Forgent Glass Impact Price"
        Return ForgentGlassPrice(oCommon, oWindow, ComponentName)

      ' NewGlassPrice and GlassLogoBugPrice get only the common and window objects, so whatever
      ' they price is decided by the window alone.
      Case "ReturnNewGlassPrice"
        If oWindow Is Nothing Then Exit Function
        FunctionFound = True
        Return NewGlassPrice(oCommon, oWindow)

      ' GlassPrice serves the add-on, deduct, preserve, base and spacer names. The ComponentName
      ' string is the only argument that differs, so how a deduct is applied is decided inside
      ' GlassPrice from "Glass Deduct".
      Case "ReturnGlassPrice"
        If oWindow Is Nothing Then Exit Function
        FunctionFound = True
        Dim ComponentName As String = "Glass Addon"
        Return GlassPrice(oCommon, oWindow, ComponentName)

      Case "ReturnGlassPriceDeduct"
        If oWindow Is Nothing Then Exit Function
        FunctionFound = True
        Dim ComponentName As String = "Glass Deduct"
        Return GlassPrice(oCommon, oWindow, ComponentName)

      ' "Preserve" here goes to GlassPrice. "Forgent Glass Preserve Price" above goes to
      ' ForgentGlassPrice. The two names reach different helpers and must not be swapped.
      Case "ReturnPreservePrice"
        If oWindow Is Nothing Then Exit Function
        FunctionFound = True
        Dim ComponentName As String = "Preserve"
        Return GlassPrice(oCommon, oWindow, ComponentName)

      Case "ReturnGlassBasePrice"
        If oWindow Is Nothing Then Exit Function
        FunctionFound = True
        Dim ComponentName As String = "Glass Base Price"
        Return GlassPrice(oCommon, oWindow, ComponentName)

      Case "ReturnGlassSpacerPrice"
        If oWindow Is Nothing Then Exit Function
        FunctionFound = True
        Dim ComponentName As String = "Glass Spacer"
        Return GlassPrice(oCommon, oWindow, ComponentName)

      Case "ReturnGlassLogoBugPrice"
        If oWindow Is Nothing Then Exit Function
        FunctionFound = True
        Return GlassLogoBugPrice(oCommon, oWindow)

#End Region

#Region "Jambs"

      ' The extension jamb finish case is the only one that passes a component string, "Jamb
      ' Finish", to ExtensionJambFinishPrice.
      Case "ReturnExtensionJambFinishPrice"
        If oWindow Is Nothing Then Exit Function
        FunctionFound = True
        Dim ComponentName As String = "Jamb Finish"
        Return ExtensionJambFinishPrice(oCommon, oWindow, ComponentName)

      Case "ReturnNiteLatchPrice"
        If oWindow Is Nothing Then Exit Function
        FunctionFound = True
        Return NiteLatchPrice(oCommon, oWindow)

      ' The case name and the helper name do not match here: "ReturnFallProtectionDevicePrice"
      ' calls WOCDPrice. Callers must use the case string, not the helper name.
      Case "ReturnFallProtectionDevicePrice"
        If oWindow Is Nothing Then Exit Function
        FunctionFound = True
        Return WOCDPrice(oCommon, oWindow)

#End Region

#Region "Hardware Features"

      Case "ReturnTopSashHandlePrice"
        If oWindow Is Nothing Then Exit Function
        FunctionFound = True
        Return TopSashHandlePrice(oCommon, oWindow)

#End Region

#Region "Grid Patterns"

      ' #Region labels only group code in the editor and have no effect on dispatch. The cases
      ' under this label call SashLimiterPrice and FixedSashPrice.
      Case "ReturnSashLimiterPrice"
        If oWindow Is Nothing Then Exit Function
        FunctionFound = True
        Return SashLimiterPrice(oCommon, oWindow)

      Case "ReturnFixedSashPrice"
        If oWindow Is Nothing Then Exit Function
        FunctionFound = True
        Return FixedSashPrice(oCommon, oWindow)

#End Region

#Region "Balance Cover"

      Case "ReturnBalanceCoverPrice"
        If oWindow Is Nothing Then Exit Function
        FunctionFound = True
        Return BalanceCoverPrice(oCommon, oWindow)

#End Region

#Region "Pass Through"

      Case "ReturnPassThruPrice"
        If oWindow Is Nothing Then Exit Function
        FunctionFound = True
        Return PassThruPrice(oCommon, oWindow)

#End Region

#Region "Display Units"

      Case "ReturnDisplayUnitAddonPrice"
        If oWindow Is Nothing Then Exit Function
        FunctionFound = True
        Return DisplayUnitAddon(oCommon, oWindow)

#End Region

#Region "Storm Window Inserts"

      Case "ReturnStormWindowInsertGlassTypePrice"
        If oWindow Is Nothing Then Exit Function
        FunctionFound = True
        Return StormWindowInsertGlassTypePrice(oCommon, oWindow)

      Case "ReturnCustomStormWindowInsertGlassTypePrice"
        If oWindow Is Nothing Then Exit Function
        FunctionFound = True
        Return CustomStormWindowInsertGlassTypePrice(oCommon, oWindow)

#End Region

#Region "Custom Addons"

      Case "ReturnCustomGlassSpacerAddonPrice"
        If oWindow Is Nothing Then Exit Function
        FunctionFound = True
        Return CustomGlassSpacerAddon(oCommon, oWindow)

      Case "ReturnShipGlassLooseAddonPrice"
        If oWindow Is Nothing Then Exit Function
        FunctionFound = True
        Return ShipGlassLooseAddon(oCommon, oWindow)

      Case "ReturnCustomGlassTypeAddonPrice"
        If oWindow Is Nothing Then Exit Function
        FunctionFound = True
        Return CustomGlassTypeAddon(oCommon, oWindow)

      Case "ReturnMilenixQuotedCostPrice"
        If oWindow Is Nothing Then Exit Function
        FunctionFound = True
        Return MilenixQuotedCost(oCommon, oWindow)

      Case "ReturnCustomGlazingBeadAddonPrice"
        If oWindow Is Nothing Then Exit Function
        FunctionFound = True
        Return CustomGlazingBeadAddon(oCommon, oWindow)

      Case "ReturnEuroHingeCustomColorPrice"
        If oWindow Is Nothing Then Exit Function
        FunctionFound = True
        Return EuroHingeCustomColorPrice(oCommon, oWindow)

      Case "ReturnJamblinerOnlyPrice"
        If oWindow Is Nothing Then Exit Function
        FunctionFound = True
        Return JamblinerOnlyPrice(oCommon, oWindow)

      Case "ReturnExtendedJamblinerPrice"
        If oWindow Is Nothing Then Exit Function
        FunctionFound = True
        Return ExtendedJamblinerPrice(oCommon, oWindow)

      Case "ReturnGlazingBeadPrice"
        If oWindow Is Nothing Then Exit Function
        FunctionFound = True
        Return GlazingBeadPrice(oCommon, oWindow)

      Case "ReturnBeigeVinylPrice"
        If oWindow Is Nothing Then Exit Function
        FunctionFound = True
        Return BeigeVinylPrice(oCommon, oWindow)

      Case "ReturnVinylInteriorLaminatePrice"
        If oWindow Is Nothing Then Exit Function
        FunctionFound = True
        Return VinylInteriorLaminate(oCommon, oWindow)

      ' Unit, sash/frame and screen coatings call VinylExteriorCoatingPrice. Only the
      ' ComponentName changes between them.
      Case "ReturnUnitCoatingPrice"
        If oWindow Is Nothing Then Exit Function
        FunctionFound = True
        Dim ComponentName As String = "Unit Coating"
        Return VinylExteriorCoatingPrice(oCommon, oWindow, ComponentName)

      Case "ReturnSashFrameCoatingPrice"
        If oWindow Is Nothing Then Exit Function
        FunctionFound = True
        Dim ComponentName As String = "SashFrame Coating"
        Return VinylExteriorCoatingPrice(oCommon, oWindow, ComponentName)

      Case "ReturnScreenCoatingPrice"
        If oWindow Is Nothing Then Exit Function
        FunctionFound = True
        Dim ComponentName As String = "Screen Coating"
        Return VinylExteriorCoatingPrice(oCommon, oWindow, ComponentName)

      ' Casing coating is the one coating name routed to VinylExteriorCoatingPriceWrapping instead
      ' of VinylExteriorCoatingPrice. It still gets a ComponentName the same way.
      Case "ReturnCasingCoatingPrice"
        If oWindow Is Nothing Then Exit Function
        FunctionFound = True
        Dim ComponentName As String = "Casing Coating"
        Return VinylExteriorCoatingPriceWrapping(oCommon, oWindow, ComponentName)

      ' These custom sill, casing, back band and nosing add-on names have no "Price" suffix,
      ' unlike most cases. Callers must send them exactly as written.
      Case "ReturnCustomSillAddon"
        If oWindow Is Nothing Then Exit Function
        FunctionFound = True
        Return CustomSillAddon(oCommon, oWindow)

      Case "ReturnCustomExteriorCasingAddon"
        If oWindow Is Nothing Then Exit Function
        FunctionFound = True
        Return CustomExteriorCasingAddon(oCommon, oWindow)

      Case "ReturnCustomBackBandAddon"
        If oWindow Is Nothing Then Exit Function
        FunctionFound = True
        Return CustomBackBandAddon(oCommon, oWindow)

      Case "ReturnCustomSillNosingAddon"
        If oWindow Is Nothing Then Exit Function
        FunctionFound = True
        Return CustomSillNosingAddon(oCommon, oWindow)

      Case "ReturnCustomInteriorCasingAddon"
        If oWindow Is Nothing Then Exit Function
        FunctionFound = True
        Return CustomInteriorCasingAddon(oCommon, oWindow)

      Case "ReturnGlassLaminateColorPrice"
        If oWindow Is Nothing Then Exit Function
        FunctionFound = True
        Return GlassLaminateColorPrice(oCommon, oWindow)

      Case "ReturnCustomGridPatternAddonPrice"
        If oWindow Is Nothing Then Exit Function
        FunctionFound = True
        Return CustomGridPatternAddon(oCommon, oWindow)

      Case "ReturnCustomSpeciesAddonPrice"
        If oWindow Is Nothing Then Exit Function
        FunctionFound = True
        Return CustomSpeciesAddon(oCommon, oWindow)

      Case "ReturnSizeLimitationAddonPrice"
        If oWindow Is Nothing Then Exit Function
        FunctionFound = True
        Return SizeLimitationAddon(oCommon, oWindow)

      Case "ReturnCustomUnitAddonPrice"
        If oWindow Is Nothing Then Exit Function
        FunctionFound = True
        Return CustomUnitAddon(oCommon, oWindow)

      Case "ReturnCopperUnitAddonPrice"
        If oWindow Is Nothing Then Exit Function
        FunctionFound = True
        Return CopperUnitAddon(oCommon, oWindow)

      Case "ReturnCustomUnitColorAddonPrice"
        If oWindow Is Nothing Then Exit Function
        FunctionFound = True
        Return CustomUnitColorAddon(oCommon, oWindow)

      Case "ReturnCustomExteriorColorAddonPrice"
        If oWindow Is Nothing Then Exit Function
        FunctionFound = True
        Return CustomExteriorColorAddon(oCommon, oWindow)

      Case "ReturnCustomInteriorColorAddonPrice"
        If oWindow Is Nothing Then Exit Function
        FunctionFound = True
        Return CustomInteriorColorAddon(oCommon, oWindow)

      ' The four color-option names ("ReturnBaseColor", "ReturnExteriorFilm",
      ' "ReturnExteriorBoth", "ReturnInteriorFilm") share ForgentColorOptionPrice. The
      ' ComponentName picks base color, exterior film, both, or interior film.
      Case "ReturnBaseColor"
        If oWindow Is Nothing Then Exit Function
        FunctionFound = True
        Dim ComponentName As String = "Base Color"
        Return ForgentColorOptionPrice(oCommon, oWindow, ComponentName)

      Case "ReturnExteriorFilm"
        If oWindow Is Nothing Then Exit Function
        FunctionFound = True
        Dim ComponentName As String = "Exterior Film"
        Return ForgentColorOptionPrice(oCommon, oWindow, ComponentName)

      Case "ReturnExteriorBoth"
        If oWindow Is Nothing Then Exit Function
        FunctionFound = True
        Dim ComponentName As String = "Exterior Both"
        Return ForgentColorOptionPrice(oCommon, oWindow, ComponentName)

      Case "ReturnInteriorFilm"
        If oWindow Is Nothing Then Exit Function
        FunctionFound = True
        Dim ComponentName As String = "Interior Film"
        Return ForgentColorOptionPrice(oCommon, oWindow, ComponentName)

      Case "ReturnCustomScreenColorAddonPrice"
        If oWindow Is Nothing Then Exit Function
        FunctionFound = True
        Return CustomScreenColorAddon(oCommon, oWindow)

      Case "ReturnCustomGIABarColorAddonPrice"
        If oWindow Is Nothing Then Exit Function
        FunctionFound = True
        Return CustomGIABarColorAddon(oCommon, oWindow)

      Case "ReturnReinforcedSillPrice"
        If oWindow Is Nothing Then Exit Function
        FunctionFound = True
        Return ReinforcedSillPrice(oCommon, oWindow)

      ' The 54 in the case name is carried into the helper name LockHeight54Price. No numeric
      ' argument is passed, so any height value is applied inside the helper.
      Case "ReturnLockHeight54Price"
        If oWindow Is Nothing Then Exit Function
        FunctionFound = True
        Return LockHeight54Price(oCommon, oWindow)

#End Region

#Region "PTAC Unit Addon"

      Case "ReturnPTACUnitAddon"
        If oWindow Is Nothing Then Exit Function
        FunctionFound = True
        Return PTACUnitAddon(oCommon, oWindow)

#End Region

#Region "Installation Method Price"

      Case "ReturnInstallationMethodPrice"
        If oWindow Is Nothing Then Exit Function
        FunctionFound = True
        Return InstallationMethodPrice(oCommon, oWindow)

#End Region

#Region "Feature Prices"

      ' All four feature-price names call VinylExteriorFeaturePrice, including the interior one.
      ' The ComponentName strings keep them apart, and three of them end in " Feature Coating".
      Case "ReturnExteriorFeaturePrice"
        If oWindow Is Nothing Then Exit Function
        FunctionFound = True
        Dim ComponentName As String = "Exterior Feature Coating"
        Return VinylExteriorFeaturePrice(oCommon, oWindow, ComponentName)

      ' The interior feature passes "Interior Finish" to the exterior-named helper. This string is
      ' unrelated to the InteriorFinishPrice helpers used in the Finish Material cases.
      Case "ReturnInteriorFeaturePrice"
        If oWindow Is Nothing Then Exit Function
        FunctionFound = True
        Dim ComponentName As String = "Interior Finish"
        Return VinylExteriorFeaturePrice(oCommon, oWindow, ComponentName)

      Case "ReturnScreenFeaturePrice"
        If oWindow Is Nothing Then Exit Function
        FunctionFound = True
        Dim ComponentName As String = "Screen Feature Coating"
        Return VinylExteriorFeaturePrice(oCommon, oWindow, ComponentName)

      Case "ReturnScreenTrackFeaturePrice"
        If oWindow Is Nothing Then Exit Function
        FunctionFound = True
        Dim ComponentName As String = "Screen Track Feature Coating"
        Return VinylExteriorFeaturePrice(oCommon, oWindow, ComponentName)

      Case "ReturnDirectSetSidelitePrice"
        If oWindow Is Nothing Then Exit Function
        FunctionFound = True
        Return DirectSetSidelitePrice(oCommon, oWindow)

      Case "ReturnVentingSidelitePrice"
        If oWindow Is Nothing Then Exit Function
        FunctionFound = True
        Return VentingSidelitePrice(oCommon, oWindow)

      ' The case name "ReturnFrameExtensionPrice" maps to VinylFrameExtensionPrice. As with other
      ' cases, the case string, not the helper name, is what callers use.
      Case "ReturnFrameExtensionPrice"
        If oWindow Is Nothing Then Exit Function
        FunctionFound = True
        Return VinylFrameExtensionPrice(oCommon, oWindow)

#End Region

#Region "Door Sill Component Options"

      Case "ReturnDoorSillColorPrice"
        If oWindow Is Nothing Then Exit Function
        FunctionFound = True
        Return DoorSillColorPrice(oCommon, oWindow)

#End Region

#Region "Door Sill On Window Type"

      ' Two regions share the label "Door Sill On Window Type". Because region labels are
      ' editor-only, the door-sill-on-window and steel door sill cases still dispatch separately
      ' by their own names.
      Case "ReturnDoorSillOnWindowPrice"
        If oWindow Is Nothing Then Exit Function
        FunctionFound = True
        Return DoorSillOnWindowPrice(oCommon, oWindow)

#End Region

#Region "Door Sill On Window Type"

      Case "ReturnSteelDoorSillPrice"
        If oWindow Is Nothing Then Exit Function
        FunctionFound = True
        Return SteelDoorSillPrice(oCommon, oWindow)

#End Region

#Region "Sash Addon Prices"

      ' The sash add-on names each map one-to-one to a helper that takes only the common and
      ' window objects. Any choice between variants is made inside those helpers from the window.
      Case "ReturnBottomRail12Price"
        If oWindow Is Nothing Then Exit Function
        FunctionFound = True
        Return BottomRail12Price(oCommon, oWindow)

      Case "ReturnTiltTurnHingingPrice"
        If oWindow Is Nothing Then Exit Function
        FunctionFound = True
        Return TiltTurnHingingPrice(oCommon, oWindow)

      Case "ReturnPanelGroovePrice"
        If oWindow Is Nothing Then Exit Function
        FunctionFound = True
        Return PanelGroovePrice(oCommon, oWindow)

      Case "ReturnConstructionPanelPrice"
        If oWindow Is Nothing Then Exit Function
        FunctionFound = True
        Return ConstructionPanelPrice(oCommon, oWindow)

      Case "ReturnSashConstructionPrice"
        If oWindow Is Nothing Then Exit Function
        FunctionFound = True
        Return SashConstructionPrice(oCommon, oWindow)

      Case "ReturnRaisedMouldingPrice"
        If oWindow Is Nothing Then Exit Function
        FunctionFound = True
        Return RaisedMouldingPrice(oCommon, oWindow)

      Case "ReturnElectronicMultiPointLockPrice"
        If oWindow Is Nothing Then Exit Function
        FunctionFound = True
        Return ElectronicMultiPointLockPrice(oCommon, oWindow)

#End Region

#Region "Color Combo"

      ' Special color combo pricing has its own helper. It is not routed through
      ' ForgentColorOptionPrice or the custom color add-ons above.
      Case "ReturnSpecialColorComboPrice"
        If oWindow Is Nothing Then Exit Function
        FunctionFound = True
        Return SpecialColorComboPrice(oCommon, oWindow)

#End Region

#Region "FSC List"

      Case "ReturnFSCListPrice"
        If oWindow Is Nothing Then Exit Function
        FunctionFound = True
        Return FSCListPrice(oCommon, oWindow)

      ' BackPrimePrice sits in the same region as the FSC list price. Like every other case, it
      ' returns 0 and leaves FunctionFound unchanged when oWindow is Nothing.
      Case "ReturnBackPrimePrice"
        If oWindow Is Nothing Then Exit Function
        FunctionFound = True
        Return BackPrimePrice(oCommon, oWindow)
#End Region

    End Select

  End Function

#End Region
End Class
