' Prices exterior door parts for a price book. Each private function reads the unit's current
' back-end answers and flags through CSSharedFunctions, builds pricing-table keys from them, and
' returns a single Single amount from DataAccess, window lookups or custom values.
' ExteriorDoorPanelPrice starts from a slab sub-unit and works up to its parent window. It first
' normalises the nominal size for custom widths and multi-slide 4-0 units, then branches by sash
' material, Craftsman model and stile/rail flags, and may finish with a frame-thickness
' multiplier. FiberglassDoorBasePrice keeps a running total whose assignments, deductions and
' additions depend on the order they are written in. The functions keep only local state, and each
' one resolves its own price book ID.
Partial Public Class TaldaNix_2021 : Inherits VSAPKLibrary

#Region "Exterior Door Panel Prices"
	''' <summary>
	''' Returns the panel price for one slab sub-unit. Early Exit Function paths return the
	''' function's default of 0, and paths that fall through return fltPanelPrice, which also starts
	''' at 0. So fiberglass units, Custom or Configure styles, skipped Vista Luxe cases, fixed
	''' direct-set sidelites and combinations no branch matches all price at 0.
	''' </summary>
	Private Function ExteriorDoorPanelPrice(ByVal oCommon As VSACommon, ByVal oSlabSU As Window) As Single
		Dim pid As Integer
		Dim SDLT_Craftsman As String
		Dim oWindowDim, oModifyPanelWidths As Dimension
		Dim oParentWindow As AWindow
        Dim oModifyIntermediateRails As Dimension
        Dim LinePkg As String
        Dim fltPanelPrice As Single

		'set Panel Package price variables to 0
		Dim fltHorizontalPkgPrc As Single = 0
		Dim fltVerticalPkgPrc As Single = 0
		Dim fltThickerPanelPkgPrc As Single = 0
        Dim DeadlatchSet As String
        Dim PanelMaterial As String
        Dim FrameThickness As String
        Dim SpecialRaisedPanel As Boolean
        Dim SpecialStileRailVisible As Boolean
        Dim ATwoWide As Boolean
        Dim AThreeWide As Boolean
        Dim CustomStileRailVisible As Boolean
        Dim DoorOversized As Boolean
        Dim VistaLuxeVisible As Boolean
        Dim FoldingPatioOrWindow As Boolean
        Dim LockRail8 As Boolean
        Dim MultiSlide As Boolean
        Dim mszType As String
        Dim NominalSize As String
        Dim SashMaterial As String
        ' All answers and flags below come from the parent window. The custom-width band, however,
        ' is read from oSlabSU's own Nominal Panel Width dimension, so this expects the slab
        ' sub-unit rather than the whole unit.
        oParentWindow = CSSharedFunctions.GetParentWindow(oSlabSU, SubUnitTypes.All)
        pid = GetPriceBookID(oParentWindow.LibraryObject)
        SashMaterial = CSSharedFunctions.GetQuestionCurrentBackEndValue(oParentWindow, "Unit", "Sash Material", True, "")
        PanelMaterial = CSSharedFunctions.GetQuestionCurrentBackEndValue(oParentWindow, "Unit", "Panel Style", True, "")
        FrameThickness = CSSharedFunctions.GetQuestionCurrentBackEndValue(oParentWindow, "Unit", "Panel Thickness", True, "")
        Dim PanelSpecies As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(oParentWindow, "Species-Finish-Color", "Sash Species", True, "")
        Dim Series As String = oParentWindow.SeriesName
        ' SDLT_Craftsman holds the Model answer and is only ever compared with "Craftsman".
        ' DeadlatchSet holds the Hinging answer and is only compared with "SDLT".
        SDLT_Craftsman = CSSharedFunctions.GetQuestionCurrentBackEndValue(oParentWindow, "Unit", "Model", True, "")
        ' LinePkg is used only as the key into the frame-thickness multiplier table near the end.
        LinePkg = CSSharedFunctions.GetQuestionCurrentBackEndValue(oParentWindow, "Unit", "Pricing Lookup", False, "")
        DeadlatchSet = CSSharedFunctions.GetQuestionCurrentBackEndValue(oParentWindow, "Unit", "Hinging", True, "")
        SpecialRaisedPanel = CSSharedFunctions.CC_IsSpecialRaisedPanelDoor(oParentWindow)
        SpecialStileRailVisible = CSSharedFunctions.CC_IsOneWide(oParentWindow)
        ATwoWide = CSSharedFunctions.CC_IsTwoWide(oParentWindow)
        AThreeWide = CSSharedFunctions.CC_IsThreeWide(oParentWindow)
        CustomStileRailVisible = CSSharedFunctions.CC_IsCustomStileRailDoor(oParentWindow)
        VistaLuxeVisible = CSSharedFunctions.CC_IsVistaLuxe(oParentWindow)
        FoldingPatioOrWindow = CSSharedFunctions.CC_IsFoldingDoorOrWindow(oParentWindow)
        LockRail8 = CSSharedFunctions.CC_IsLockRail8(oParentWindow)
        MultiSlide = CSSharedFunctions.CC_IsMultiSlide(oParentWindow)
        'is oversized is used in the code
        'set flag to false
        DoorOversized = False
        ' NominalSize has the form width x height, as the rebuilt "2-0x" & height values below
        ' show. Later branches match it exactly, test substrings, or treat the literal "Oversized"
        ' as its own pricing path.
        NominalSize = CSSharedFunctions.GetQuestionCurrentBackEndValue(oParentWindow, "Unit", "Nominal Size", False, "")
        'if custom width set size to oversized
        oModifyPanelWidths = oParentWindow.Dimensions.Item("Modify Panel Widths")
        ' The size is rebuilt only when Modify Panel Widths exists, is visible and has a visible
        ' answer whose back-end name is "Yes". In every other case the answered nominal size is
        ' priced as is.
        If Not oModifyPanelWidths Is Nothing Then
            If oModifyPanelWidths.Visible Then
                If Not oModifyPanelWidths.CurrentAnswer Is Nothing Then
                    If oModifyPanelWidths.CurrentAnswer.Visible Then
                        'this only applies on the fixed size (vs. sash assembly) leg shown here
                        If oModifyPanelWidths.CurrentAnswerBackendName = "Yes" Then
                            ' If the slab has no Nominal Panel Width dimension, or it is hidden,
                            ' NominalSize stays as answered even though custom widths were
                            ' requested.
                            oWindowDim = oSlabSU.Dimensions.Item("Nominal Panel Width")
                            If Not oWindowDim Is Nothing Then
                                If oWindowDim.Visible Then
                                    If NominalSize.Contains("x") Then
                                        ' Keeps everything after the first "x" as the height. For
                                        ' "2-8x6-8", Length 7 minus (IndexOf 3 + 1) leaves
                                        ' Right(..., 3) = "6-8".
                                        Dim strNominalHeight As String = Right(NominalSize, NominalSize.Length - (NominalSize.IndexOf("x") + 1))
                                        ' Bands the custom width up to the next standard table
                                        ' width and keeps the original height. With height "6-8",
                                        ' a 30.5 width becomes "2-8x6-8" and a 38 width becomes
                                        ' "3-6x6-8", or "Oversized" for Clad. Anything over 41.75
                                        ' becomes "Oversized".
                                        Select Case oWindowDim.Value
                                            Case Is <= 23.75! 'need to set 1-8 to 2-0 since we use 2-0 table for 1-8 as well
                                                NominalSize = "2-0x" & strNominalHeight
                                                ' Craftsman widths up to 23.75 go one step further,
                                                ' to the 2-6 row.
                                                If SDLT_Craftsman = "Craftsman" Then NominalSize = "2-6x" & strNominalHeight
                                            Case Is <= 29.75!
                                                NominalSize = "2-6x" & strNominalHeight
                                            Case Is <= 31.75!
                                                NominalSize = "2-8x" & strNominalHeight
                                            Case Is <= 35.75!
                                                NominalSize = "3-0x" & strNominalHeight
                                            Case Is <= 41.75!
                                                NominalSize = "3-6x" & strNominalHeight
                                                If SashMaterial = "Clad" Then NominalSize = "Oversized"
                                            Case Else
                                                NominalSize = "Oversized"
                                        End Select
                                    Else
                                        ' A size with no "x" cannot be split into width and
                                        ' height, so it is priced as Oversized.
                                        If NominalSize <> "Oversized" Then NominalSize = "Oversized"
                                    End If
                                End If 'Visible
                            End If 'Not oWindowDim Is Nothing()
                        End If 'If CurrentAnswer = "Yes" Then
                    End If 'If oModifyPanelWidths.CurrentAnswer.Visible Then
                End If 'If Not oModifyPanelWidths.CurrentAnswer Is Nothing Then
            End If 'if visible
        End If 'If Not oModifyPanelWidths Is Nothing Then

        ' A multi-slide size containing "4-0" anywhere, as width or height, is relabelled
        ' Oversized before any lookup.
        If MultiSlide And NominalSize.Contains("4-0") Then
            NominalSize = "Oversized"
        End If
        ' mszType keeps "No" unless Modify Intermediate Rails and its answer both exist and are
        ' visible. Only the non-Craftsman wood branch reads it, looking for "24".
        mszType = "No"
        oModifyIntermediateRails = oParentWindow.Dimensions.Item("Modify Intermediate Rails")
        If Not oModifyIntermediateRails Is Nothing Then
            If oModifyIntermediateRails.Visible Then
                If Not oModifyIntermediateRails.CurrentAnswer Is Nothing Then
                    If oModifyIntermediateRails.CurrentAnswer.Visible Then
                        mszType = oModifyIntermediateRails.CurrentAnswer.ToString
                    End If
                End If
            End If
        End If
        ' Vista Luxe units are priced only when multi-slide or folding. A multi-slide Vista Luxe
        ' with a "Specify" panel style still returns 0.
        If VistaLuxeVisible Then
            If (Not MultiSlide And Not FoldingPatioOrWindow) Then Exit Function
            If MultiSlide And PanelMaterial.Contains("Specify") Then Exit Function
        End If
        ' Fiberglass skips every branch and the thickness step, so the result is 0.
        If SashMaterial = "Fiberglass" Then
            'Do Nothing
        Else
            'no price for Craftsman custom options other than Custom Width
            If PanelMaterial.Contains("Custom") Or PanelMaterial.Contains("Configure") Then Exit Function
            ' A sidelite answered "Fixed - Direct Set" sets this flag. That skips both pricing
            ' branches below, so the thickness multiplier can only scale the starting 0.
            Dim fIsActiveFixed As Object
            fIsActiveFixed = False
            Dim SidelightOperation As String
            SidelightOperation = CSSharedFunctions.GetQuestionCurrentBackEndValue(oParentWindow, "Unit", "Sidelite Operation", True, "")
            If SidelightOperation = "Fixed - Direct Set" Then
                fIsActiveFixed = True
            End If
            ' Standard doors are priced by material, and the branch order matters here. Both wood
            ' branches exclude Oversized, which leaves oversized wood and extruded sizes to the
            ' ReturnOversizedDoorPanelPrice custom value. Clad looks up whatever NominalSize
            ' holds, Oversized included. Any other material leaves 0.
            If Not SpecialRaisedPanel And Not CustomStileRailVisible And fIsActiveFixed <> True Then
                ' Non-Craftsman wood uses table 1775, keyed by NominalSize and then by the panel
                ' style.
                If SashMaterial = "Wood" And Not SDLT_Craftsman = "Craftsman" And Not (NominalSize = ("Oversized")) Then
                    ' 2016 Change ComRISLookupPA
                    fltPanelPrice = DataAccess.LookupPricingAttr("", "1775", NominalSize, PanelMaterial, pid)

                    ' Adds the cross-rail-location-changed amount from table 175 to the base panel
                    ' price when the intermediate-rail answer's text contains "24".
                    If mszType.Contains("24") Then
                        Dim strCrossRailLocChngdValue As Object
                        strCrossRailLocChngdValue = DataAccess.LookupPricingAttr("CrossRailLocationChanged", "175", "-", "-", pid) ' adding Financial impact
                        fltPanelPrice += strCrossRailLocChngdValue
                    End If
                ElseIf SashMaterial = "Wood" And SDLT_Craftsman = "Craftsman" And Not (NominalSize = "Oversized") Then
                    ' Any species other than Vertical Grain Fir or Knotty Alder is looked up under
                    ' Vertical Grain Fir. The species multiplier below then corrects the price.
                    Dim strVGF As String = PanelSpecies
                    If PanelSpecies <> "Vertical Grain Fir" And PanelSpecies <> "Knotty Alder" Then
                        strVGF = "Vertical Grain Fir"
                    End If
                    ' With SDLT hinging, the two PA styles are priced under their PAS
                    ' counterparts. Other styles are unchanged.
                    If (DeadlatchSet = "SDLT") And (PanelMaterial = "PA 4661") Then
                        PanelMaterial = "PAS 4661"
                    ElseIf (DeadlatchSet = "SDLT") And (PanelMaterial = "PA 4982") Then
                        PanelMaterial = "PAS 4982"
                    End If
                    Dim strPanelStyle As Object
                    ' Example: style "PA 4661", SDLT hinging and species "Pine" give the key "PAS
                    ' 4661||Vertical Grain Fir", which is looked up together with NominalSize.
                    strPanelStyle = PanelMaterial & "||" & strVGF
                    ' 2016 LookupPricingAttr(listsheetname,panel style,3d,PriceBookID)
                    fltPanelPrice = DataAccess.LookupPricingAttr("XD Craftsman Door Panels 2017", "0", strPanelStyle, NominalSize, pid) ' adding Financial impact
                    ' The multiplier applies to every species outside these four. "Pine" is
                    ' therefore scaled by its own entry, while the two Pine-exterior combinations
                    ' keep the unscaled Vertical Grain Fir price.
                    If PanelSpecies <> "Vertical Grain Fir" And PanelSpecies <> "Knotty Alder" And _
                        PanelSpecies <> "Vertical Grain Fir Interior - Pine Exterior" And PanelSpecies <> "Knotty Alder Interior - Pine Exterior" Then
                        ' Multiply non-pine wood species by more 
                        ' 2016 LookupPricingAttr(ListSheetName, FindKey, PriceBookID)
                        fltPanelPrice = fltPanelPrice * DataAccess.LookupPricingAttr("XD Raised Panel Custom Species Mulitplier 2017", "0", PanelSpecies, "", pid) ' adding Financial impact
                    End If
                ElseIf SashMaterial = "Clad" Then
                    ' 2016 LookupPricingAttr(ListSheetName, FindKey, PriceBookID)
                    fltPanelPrice = DataAccess.LookupPricingAttr("XD Panel Prices Clad 2017", "0", NominalSize, "", pid) ' adding Financial impact
                ElseIf SashMaterial = "Extruded" And Not (NominalSize = "Oversized") Then
                    ' Extruded, not oversized: the three over-panel styles are priced as Full
                    ' Lite. Table 1794 is used when LockRail8 is set and table 1776 otherwise,
                    ' both keyed by NominalSize and then the style.
                    If SashMaterial = "Extruded" Then
                        If Not LockRail8 Then
                            Dim strSavedPanelMaterial As String = PanelMaterial
                            If PanelMaterial = "1 Panel Over 2 Panels" Or PanelMaterial = "2 Lites Over 2 Panels" Or PanelMaterial = "2 Panels Over 2 Panels" Then
                                PanelMaterial = "Full Lite"
                            End If
                            fltPanelPrice = DataAccess.LookupPricingAttr("", "1776", NominalSize, PanelMaterial, pid) ' adding Financial impact
                            ' Restoring PanelMaterial limits the Full Lite substitution to this
                            ' one lookup key.
                            PanelMaterial = strSavedPanelMaterial 'Reset back
                        ElseIf LockRail8 Then
                            Dim strSavedPanelMaterialLockRail As String = PanelMaterial
                            If PanelMaterial = "1 Panel Over 2 Panels" Or PanelMaterial = "2 Lites Over 2 Panels" Or PanelMaterial = "2 Panels Over 2 Panels" Then
                                PanelMaterial = "Full Lite"
                            End If
                            fltPanelPrice = DataAccess.LookupPricingAttr("", "1794", NominalSize, PanelMaterial, pid) ' adding Financial impact
                            PanelMaterial = strSavedPanelMaterialLockRail 'Reset back
                        End If
                    ElseIf SashMaterial = "Wood" Then
                        ' 2016 LookupPricingAttr(ListSheetName, FindKey, PriceBookID)
                        fltPanelPrice = DataAccess.LookupPricingAttr("", "1775", NominalSize, PanelMaterial, pid) ' adding Financial impact
                    End If

                ElseIf (SashMaterial = "Extruded" Or SashMaterial = "Wood") And NominalSize = "Oversized" Then
                    ' 2016 CustomValue("ReturnOversizedDoorPanelPrice", oCommon, oSlabSU)
                    fltPanelPrice = CSSharedFunctions.CustomValue("ReturnOversizedDoorPanelPrice", oCommon, oSlabSU) ' adding Financial impact
                End If
            ElseIf fIsActiveFixed <> True Then
                ' 2016 CustomValue("ReturnCustomStileRailDoorPrice", oCommon, oSlabSU)
                fltPanelPrice = CSSharedFunctions.CustomValue("ReturnCustomStileRailDoorPrice", oCommon, oSlabSU) ' adding Financial impact
                ' Special raised panels and custom stile/rail doors are priced by the
                ' ReturnCustomStileRailDoorPrice custom value. Setting DoorOversized here keeps
                ' that price out of the thickness multiplier at the end.
                DoorOversized = True
                ' The Craftsman species multiplier applies in two cases. First, a non-Pine species
                ' on an Oversized, x9-0 or x10-0 size. Second, a species outside the four listed
                ' on any size that is not Oversized. Example: Vertical Grain Fir at "3-0x8-0" is
                ' not scaled, but at "3-0x9-0" it is scaled by its Vertical Grain Fir entry.
                If SDLT_Craftsman = "Craftsman" And ((PanelSpecies <> "Pine" And (NominalSize = "Oversized" Or NominalSize.Contains("x9-0") Or NominalSize.Contains("x10-0"))) Or _
                    (PanelSpecies <> "Vertical Grain Fir" And PanelSpecies <> "Knotty Alder" And PanelSpecies <> "Vertical Grain Fir Interior - Pine Exterior" And _
                    PanelSpecies <> "Knotty Alder Interior - Pine Exterior" And NominalSize <> "Oversized")) Then
                    ' Multiply non-pine wood species or solid 4-0 or 5-0 by more
                    ' 2016 LookupPricingAttr(ListSheetName, FindKey, PriceBookID)
                    fltPanelPrice = fltPanelPrice * DataAccess.LookupPricingAttr("XD Raised Panel Custom Species Mulitplier 2017", "0", PanelSpecies, "", pid) ' adding Financial impact
                    ' The scaled price is rounded with the Nearest direction before the thickness
                    ' check.
                    fltPanelPrice = SharedLibrary.MathHelpers.Round(fltPanelPrice, 1, TormeVex.GeneralMath.RoundDirection.Nearest)
                End If
            End If
            ' DoorOversized is set only in the custom stile/rail branch, and special raised panels
            ' are excluded directly. Only prices from the standard material branches reach the
            ' multiplier.
            If Not SpecialRaisedPanel And Not DoorOversized Then
                ' Only a 2 1/4" panel thickness is scaled. The multiplier is keyed by the Pricing
                ' Lookup answer, and the product is rounded the same way as the Craftsman species
                ' case.
                If FrameThickness = "2 1/4""" Then
                    ' 2016 LookupPricingAttr(ListSheetName, FindKey, PriceBookID)
                    fltPanelPrice = fltPanelPrice * DataAccess.LookupPricingAttr("XDFrameThicknessMultiplier 2017", "0", LinePkg, "", pid) ' adding Financial impact
                    fltPanelPrice = SharedLibrary.MathHelpers.Round(fltPanelPrice, 1, TormeVex.GeneralMath.RoundDirection.Nearest)
                End If
            End If
        End If
        Return fltPanelPrice
    End Function
#End Region

#Region "Custom Panel Style Add-on"

    ''' <summary>
    ''' Returns the custom panel style list add-on plus its shipping/setup add-on, both read from
    ''' the window's Unit answers.
    ''' </summary>
    Private Function CustomPanelStyleAddon(ByVal oCommon As VSACommon, ByVal oWindow As Window) As Single
        Dim CustomAddOnPrice As Single
        Dim CustomShipSetupAddOnPrice As Single
        CustomAddOnPrice = CSSharedFunctions.ReturnWindowAddonPrice(oWindow, "Unit", "Custom Panel Style List Add-on", False)
        CustomShipSetupAddOnPrice = CSSharedFunctions.ReturnWindowAddonPrice(oWindow, "Unit", "Custom Panel Style Shipping/Setup List Add-on", False)
        ' When both add-ons are zero, no Return runs, so the function yields the Single default of
        ' 0, the same value as the sum.
        If CustomAddOnPrice = 0 And CustomShipSetupAddOnPrice = 0 Then
        Else
            Return (CustomAddOnPrice + CustomShipSetupAddOnPrice)
        End If
    End Function
#End Region

#Region "Fiberglass Door Extruded Frame"
    ''' <summary>
    ''' Builds the fiberglass door price in Result. A width-based panel price, doubled for two-wide
    ''' units, is replaced by a frame price for loose frames or custom styles. A panel-only deduct
    ''' is then subtracted for loose sashes. Height adders are added next, and on the legacy frame
    ''' path so are the frame height and Ultra Series extruded frame adders.
    ''' </summary>
    Private Function FiberglassDoorBasePrice(ByVal oCommon As VSACommon, ByVal oWindow As Window) As Single
        Dim NominalSize As String
        Dim PriceBookID As Integer
        Dim ATwoWideDoor As Boolean
        Dim CompleteUnit As Boolean
        Dim LooseFrame As Boolean
        Dim LooseSash As Boolean
        Dim SUAll As Boolean
        Dim UseNewXDFrame As Boolean
        Dim fbrDoorHeightPrice As Single
        Dim fbrDoorBasePrice As Single
        Dim Result As Single = 0
        Dim fbrDoorFramePrice As Single = 0
        Dim fbrDoorPanelFramePrice As Single = 0
        Dim fbrDoorExtrudedFramePrice As Single = 0
        Dim SashMaterial As String
        Dim Hinging As String
        Dim PanelStyle As String
        Dim Series As String
        Dim LookupPricing As String
        PriceBookID = GetPriceBookID(oWindow.LibraryObject)
        NominalSize = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Unit", "Nominal Size", False, "")
        SashMaterial = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Unit", "Sash Material", True, "")
        PanelStyle = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Unit", "Panel Style", True, "")
        Hinging = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Unit", "Hinging", True, "")
        Series = oWindow.SeriesName
        LookupPricing = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Unit", "Pricing Lookup", False, "")
        ATwoWideDoor = CSSharedFunctions.CC_IsTwoWide(oWindow)
        CompleteUnit = CSSharedFunctions.CC_IsCompleteUnit(oWindow)
        LooseFrame = CSSharedFunctions.CC_IsLooseFrame(oWindow)
        LooseSash = CSSharedFunctions.CC_IsLooseSash(oWindow)
        SUAll = CSSharedFunctions.CC_IsSUAll(oWindow)
        ' UseNewXDFrame makes both the frame price and the loose-sash deduct come from
        ' NewExteriorDoorFramePrice. It also skips the legacy frame adders at the end.
        UseNewXDFrame = CSSharedFunctions.CC_RunNewXDFrame(oWindow)
        fbrDoorHeightPrice = 0.0!
        fbrDoorBasePrice = 0.0!
        ' Custom panel styles never get a table panel price. Their Result comes only from the
        ' frame step below.
        If (CompleteUnit Or LooseSash) And (Not PanelStyle.Contains("Custom")) Then
            ' Width is matched by substring in this order, and the first match wins. "2-8x6-0"
            ' contains both "2-8" and "6-0" but is priced from the 2-8 table. The 5-0, 5-4 and 6-0
            ' widths share the 2-6, 2-8 and 3-0 tables. A size that matches none leaves Result at
            ' 0.
            If NominalSize.Contains("1-0") Then
                Result = DataAccess.LookupPricingAttr("XD Fiberglass Doors 1-0 Width", "0", PanelStyle, "", PriceBookID)  ' adding Financial impact
            ElseIf NominalSize.Contains("1-2") Then
                Result = DataAccess.LookupPricingAttr("XD Fiberglass Doors 1-2 Wide", "0", PanelStyle, "", PriceBookID)  ' adding Financial impact
            ElseIf NominalSize.Contains("2-6") Or NominalSize.Contains("5-0") Then
                Result = DataAccess.LookupPricingAttr("XD Fiberglass Doors 2-6 Wide", "0", PanelStyle, "", PriceBookID)  ' adding Financial impact
            ElseIf NominalSize.Contains("2-8") Or NominalSize.Contains("5-4") Then
                Result = DataAccess.LookupPricingAttr("XD Fiberglass Doors 2-8 Wide", "0", PanelStyle, "", PriceBookID)  ' adding Financial impact
            ElseIf NominalSize.Contains("3-0") Or NominalSize.Contains("6-0") Then
                Result = DataAccess.LookupPricingAttr("XD Fiberglass Doors 3-0 Wide", "0", PanelStyle, "", PriceBookID)  ' adding Financial impact
            End If
        End If

        If CompleteUnit And Not PanelStyle.Contains("Custom") Then
            ' Two-wide complete units count two panels.
            If ATwoWideDoor Then Result = Result * 2
        End If
        ' A two-wide loose sash is doubled only when SUAll is also set.
        If LooseSash And SUAll And ATwoWideDoor And Not PanelStyle.Contains("Custom") Then Result = Result * 2

        'do this up here or we will add twice
        If LooseFrame Or PanelStyle.Contains("Custom") Then
            ' Result is overwritten rather than added to, so a loose frame drops any panel price
            ' computed above. The legacy table is chosen by SDLT hinging first, then by two-wide
            ' versus one-wide, and every table is keyed by the Pricing Lookup answer.
            If Not UseNewXDFrame Then
                If Hinging = "SDLT" Then
                    fbrDoorExtrudedFramePrice = DataAccess.LookupPricingAttr("XD Fiberglass Door Frame Only - Sdlt", "0", LookupPricing, "", PriceBookID)  ' adding Financial impact 
                Else
                    If ATwoWideDoor Then
                        fbrDoorExtrudedFramePrice = DataAccess.LookupPricingAttr("XD Fiberglass Door Frame Only - 2Wide", "0", LookupPricing, "", PriceBookID)  ' adding Financial impact 
                    Else
                        fbrDoorExtrudedFramePrice = DataAccess.LookupPricingAttr("XD Fiberglass Door Frame Only - 1Wide", "0", LookupPricing, "", PriceBookID)  ' adding Financial impact 
                    End If
                End If
                'end if not new frame
            Else
                fbrDoorExtrudedFramePrice = NewExteriorDoorFramePrice(oCommon, oWindow)
            End If
            Result = fbrDoorExtrudedFramePrice
        End If

        ' Loose sashes subtract an amount from the running total. On the legacy path it is a
        ' panel-only deduct, chosen the same way as the frame tables. On the new frame path it is
        ' the NewExteriorDoorFramePrice amount.
        If LooseSash And Not PanelStyle.Contains("Custom") Then
            If Not UseNewXDFrame Then
                If Hinging = "SDLT" Then
                    fbrDoorPanelFramePrice = DataAccess.LookupPricingAttr("XD Fiberglass Door Panel Only Deduct - Sdlt", "0", LookupPricing, "", PriceBookID)  ' adding Financial impact 
                Else
                    If ATwoWideDoor Then
                        fbrDoorPanelFramePrice = DataAccess.LookupPricingAttr("XD Fiberglass Door Panel Only Deduct - 2Wide", "0", LookupPricing, "", PriceBookID)  ' adding Financial impact 
                    Else
                        fbrDoorPanelFramePrice = DataAccess.LookupPricingAttr("XD Fiberglass Door Panel Only Deduct - 1Wide", "0", LookupPricing, "", PriceBookID)  ' adding Financial impact 
                    End If
                End If
            Else
                fbrDoorPanelFramePrice = NewExteriorDoorFramePrice(oCommon, oWindow)
            End If
            Result = Result - fbrDoorPanelFramePrice
        End If

        ' Height adders: the 7-0 tables are keyed by SashMaterial and the 8-0 tables by
        ' PanelStyle. For each height, SDLT hinging is tested before the general table. A size
        ' with neither "x7-0" nor "x8-0" leaves the adder at 0.
        If (CompleteUnit Or LooseSash) And Not (PanelStyle.Contains("Custom")) Then
            If (NominalSize.Contains("x7-0")) And (Hinging = "SDLT") Then 'In the height or width 7-0 or 8-0 SDLT
                fbrDoorHeightPrice = DataAccess.LookupPricingAttr("XD Fiberglass Doors 7-0 Height Sdlt", "0", SashMaterial, "", PriceBookID)
            ElseIf NominalSize.Contains("x7-0") Then
                fbrDoorHeightPrice = DataAccess.LookupPricingAttr("XD Fiberglass Doors 7-0 Height-1Wide", "0", SashMaterial, "", PriceBookID)
            ElseIf (NominalSize.Contains("x8-0")) And (Hinging = "SDLT") Then
                fbrDoorHeightPrice = DataAccess.LookupPricingAttr("XD Fiberglass Doors 8-0 Height - Sdlt", "0", PanelStyle, "", PriceBookID)  ' adding Financial impact 
            ElseIf NominalSize.Contains("x8-0") Then
                fbrDoorHeightPrice = DataAccess.LookupPricingAttr("XD Fiberglass Doors 8-0 Height - 1-2 Wide", "0", PanelStyle, "", PriceBookID)  ' adding Financial impact 
            End If
            ' Doubling follows the panel rules above: always for two-wide complete units, and for
            ' two-wide loose sashes only with SUAll.
            If ATwoWideDoor And CompleteUnit Then
                fbrDoorHeightPrice = fbrDoorHeightPrice * 2
            ElseIf ATwoWideDoor And LooseSash Then
                If SUAll Then
                    fbrDoorHeightPrice = fbrDoorHeightPrice * 2
                End If
            End If
            Result = Result + fbrDoorHeightPrice
        End If
        If Not UseNewXDFrame Then
            ' Loose frames add a frame height adder. One "7-0\8-0" table per hinging or width case
            ' serves both heights, checked as SDLT, then one-wide, then two-wide.
            If LooseFrame Then
                If NominalSize.Contains("x7-0") And (Hinging = "SDLT") Then 'In the height or width 7-0 or 8-0 SDLT
                    fbrDoorHeightPrice = DataAccess.LookupPricingAttr("XD Fiberglass Doors 7-0\8-0 Height Frame - Sdlt", "0", SashMaterial, "", PriceBookID)
                ElseIf NominalSize.Contains("x7-0") And (Not ATwoWideDoor) Then
                    fbrDoorHeightPrice = DataAccess.LookupPricingAttr("XD Fiberglass Doors 7-0\8-0 Height Frame - 1Wide", "0", SashMaterial, "", PriceBookID)
                ElseIf NominalSize.Contains("x7-0") And (ATwoWideDoor) Then
                    fbrDoorHeightPrice = DataAccess.LookupPricingAttr("XD Fiberglass Doors 7-0\8-0 Height Frame - 2Wide", "0", SashMaterial, "", PriceBookID)
                ElseIf (NominalSize.Contains("x8-0")) And (Hinging = "SDLT") Then
                    fbrDoorHeightPrice = DataAccess.LookupPricingAttr("XD Fiberglass Doors 7-0\8-0 Height Frame - Sdlt", "0", SashMaterial, "", PriceBookID)  ' adding Financial impact 
                ElseIf NominalSize.Contains("x8-0") And (Not ATwoWideDoor) Then
                    fbrDoorHeightPrice = DataAccess.LookupPricingAttr("XD Fiberglass Doors 7-0\8-0 Height Frame - 1Wide", "0", SashMaterial, "", PriceBookID)  ' adding Financial impact 
                ElseIf NominalSize.Contains("x8-0") And (ATwoWideDoor) Then
                    fbrDoorHeightPrice = DataAccess.LookupPricingAttr("XD Fiberglass Doors 7-0\8-0 Height Frame - 2Wide", "0", SashMaterial, "", PriceBookID)  ' adding Financial impact 
                End If
                Result = Result + fbrDoorHeightPrice
            End If

            'for future add width of oversize sizes, Presently Fiberglass doors go no wider than 6-0
            If (CompleteUnit Or LooseFrame) And Series = "Ultra Series" Then
                fbrDoorExtrudedFramePrice = DataAccess.LookupPricingAttr("XD Fbrgls Door Extruded Frame", "0", NominalSize, "", PriceBookID)  ' adding Financial impact 
                Result = Result + fbrDoorExtrudedFramePrice
            End If
        End If 'end not new frame

        fbrDoorBasePrice = Result
        Return fbrDoorBasePrice
    End Function

#End Region

#Region "Panel Package Prices"

    ''' <summary>
    ''' Returns the panel package price from table 532, keyed by a width band taken from the
    ''' window's first fixed sub-unit.
    ''' </summary>
    Private Function PanelPackagePrice(ByVal oCommon As VSACommon, ByVal oWindow As Window) As Single
        Dim NominalSize As String
        Dim PriceBookID As Integer
        Dim CustomWidthVisible As Boolean
        Dim oSubUnits As WindowList
        Dim fltPanelPkgPrc As Single
        Dim fltPkgTotal As Single = 0.0!
        Dim strWdKey As String
        Dim SashMaterial As String
        Dim dblLineSize As Single

        PriceBookID = GetPriceBookID(oWindow.LibraryObject)
        NominalSize = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Unit", "Nominal Size", False, "")
        SashMaterial = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Unit", "Sash Material", True, "")
        CustomWidthVisible = CSSharedFunctions.CC_IsCustomWidthUnit(oWindow)
        dblLineSize = 0.0
        strWdKey = " "

        oSubUnits = oWindow.SubUnits.GetByType(SubUnitTypes.Fixed)
        ' Only the first fixed sub-unit's width is used. Other fixed panels do not affect the
        ' band.
        dblLineSize = oSubUnits.Item(0).Width
        ' Bands include their upper limit: a width of 18 gives "18", 30 gives "32", 36 gives "36",
        ' and 50 gives "999".
        If dblLineSize <= 18 Then
            strWdKey = "18"
        ElseIf dblLineSize <= 32 Then
            strWdKey = "32"
        ElseIf dblLineSize <= 36 Then
            strWdKey = "36"
        ElseIf dblLineSize <= 48 Then
            strWdKey = "48"
        Else
            strWdKey = "999"
        End If

        ' 2016 Old Lookup: LookupPricingAttr(listsheetname, findkey, findcolumn, cost, PriceBookID)
        ' 2016 New Lookup: LookupPricingAttr(listsheetname, findkey, col1, col2, col3, PriceBookID)
        ' 2016 act on oWindow instead of oUnit
        fltPanelPkgPrc = oWindow.LookupPricingAttr(strWdKey, "532", "-", "-", PriceBookID)

        fltPkgTotal = fltPanelPkgPrc
        Return fltPkgTotal
    End Function

#End Region

End Class
