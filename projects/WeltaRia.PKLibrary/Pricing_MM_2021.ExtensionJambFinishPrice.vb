' Prices the extension jamb finish for a window that belongs to a sash group, and charges it only
' on the group's first window. The topmost window in the parent chain supplies the wrapping, the
' answered questions and the frame checks. The group's distinct windowsets pick a shape code, and
' custom-value calls give a base price. For vinyl frames, the base price is scaled by a
' pricing-attribute factor, together with any custom-species surcharge and radius-head deduction.
' Vivante frames with deep jambs and a finished interior also get a finish material cost worked
' out from jamb area, and only a "Jamb Finish" request returns these amounts.
Imports System.Windows.Forms
Imports WeltaRia.PKLibrary.Pricing_MM_2021.MullHelpers


Partial Public Class Pricing_MM_2021
  Inherits VSAPKLibrary


#Region "Private Functions"

  ''MMR-15
  Private Function ExtensionJambFinishPrice(ByVal oCommon As VSACommon, ByVal oWindow As Window, ByVal strReturn As String) As Single
    ' x holds the vinyl finish price and stays 0 unless the vinyl branch below sets it, so a
    ' non-vinyl window can return only the Vivante add-on.
    Dim x As Single = 0
    Dim wnd As Window = oWindow
    ' wnd climbs to the topmost parent window. The wrapping, most questions and the CC_ checks
    ' read that root, while the group test, the window size, the price book ID and the factor
    ' lookups use oWindow itself.
    While Not wnd.ParentWindow Is Nothing
      wnd = wnd.ParentWindow
    End While
    Dim smg = GetSMGFromWindow(oWindow)
    If Not smg Is Nothing AndAlso smg.WIDs.Count > 0 Then
      ' Only the first entry of the group's WIDs is priced, so a group is charged once and every
      ' other member returns 0.
      If oWindow IsNot smg.WIDs(0) Then
        Return 0
      End If
    Else
      ' With no group, or with an empty WIDs list, the function returns 999998 whatever strReturn
      ' is, before any question or price lookup runs.
      Return 999998
    End If
    ''MMR-72
    Dim DistinctSashSmgWindowsets = New List(Of Windowset)
    ' Collects the windowsets the group's windows belong to, keeping each one once by reference
    ' comparison. For example, three windows spread over two windowsets give two entries.
    For Each wndSMG As AWindow In smg.WIDs
      Dim uniqueSMGwindowset = True
      For Each wndset In DistinctSashSmgWindowsets
        If wndSMG.ParentWindowset Is wndset Then
          uniqueSMGwindowset = False
          Exit For
        End If
      Next
      If uniqueSMGwindowset Then
        DistinctSashSmgWindowsets.Add(wndSMG.ParentWindowset)
      End If
    Next

    Dim AppliedPriceBook As String
    Dim wrap As AVSAWrapping = wnd.ParentWrapping
    Dim intPricebookID As Integer = GetPriceBookID(oWindow.LibraryObject)
    ' AppliedPriceBook is fixed at "Yes" and serves as the first key of every 403 and 404 factor
    ' lookup below.
    AppliedPriceBook = "Yes"
    Dim cstrFrameWidth = GetQuestionCurrentBackEndValue(wrap, "Casing-Jambs-Trim", "Jamb Depth")
    Dim cstrJambBase = GetQuestionCurrentBackEndValue(wrap, "Casing-Jambs-Trim", "Jamb Base", False)
    Dim cstrJambDefault = GetQuestionCurrentBackEndValue(wrap, "Casing-Jambs-Trim", "Jamb Default", False)
    Dim cstrFinish As String = GetQuestionCurrentBackEndValue(wnd, "Species-Finish-Color", "Extension Jamb Finish")
    Dim cstrColor As String = GetQuestionCurrentBackEndValue(wnd, "Species-Finish-Color", "Extension Jamb Color")
    Dim cstrSpecies As String = GetQuestionCurrentBackEndValue(wnd, "Species-Finish-Color", "Extension Jamb Species")
    Dim blnMultiWideCasement As Boolean = CC_MultiWideCasementPricing(oWindow)
    Dim blnMultiWideXJmb As Boolean = CC_MultiWideXjmbPricing(oWindow)
    Dim blnExtJambPriceRequired As Boolean = CC_ExtJambPriceRequired(oWindow)
    Dim blnIsVinyl As Boolean = CC_IsVinyl(wnd)
    Dim blnIsBowBay = CC_IsBowBay(wnd)
    Dim blnIsRadiusHead = CC_IsRadiusHead(wnd)
    Dim blnIsStandardRoundTop = CC_IsStandardRoundTop(wnd)
    Dim blnCasementBay As Boolean = CC_IsCasementBay(wnd)
    Dim blnCasementBow As Boolean = CC_IsCasementBow(wnd)
    Dim blnDHBay As Boolean = CC_IsDoubleHungBay(wnd)
    Dim blnSHBay As Boolean = CC_IsSingleHungBay(wnd)
    Dim blnIsLinealExtensionJambs As Boolean = CC_IsLinealExtensionJambs(wnd)
    Dim cstrInteriorFrameFinish As String = GetQuestionCurrentBackEndValue(wnd, "Species-Finish-Color", "Interior Frame Finish")
    Dim cstrInteriorSashFinish As String = GetQuestionCurrentBackEndValue(wnd, "Species-Finish-Color", "Interior Sash Finish")
    Dim blnIsVivante As Boolean = CC_IsVivante(wnd)


    ''MMR-15
    Dim strExtRangeValue As String = ""
    Dim sngTotFinish As Single = 0
    Dim sngAddlJambCost As Single = 0
    Dim sngSpecFinishMod As Single = 0
    Dim sngAddlWoodCost As Single = 0
    Dim sngSpecSurCharge As Single
    Dim sngCustomValue As Single
    ' Both custom values are read first. For lineal extension jambs the base price is then
    ' replaced by the lineal bulk price, while the species surcharge read here is kept.
    sngCustomValue = CustomValue("ReturnExtensionJambPrice", oCommon, oWindow)
    sngSpecSurCharge = CustomValue("ReturnCustomSpeciesAddonPrice", oCommon, oWindow)
    If blnIsLinealExtensionJambs Then
      sngCustomValue = CustomValue("ReturnComponentPartsLinealBulkPrice", oCommon, oWindow)
    End If
    Dim sngJambDim As Single = 0
    ' An empty depth or base answer leaves the value at 0. Otherwise the text is parsed by
    ' Frac2Num.
    If Not cstrFrameWidth = "" Then sngJambDim = Frac2Num(cstrFrameWidth)
    Dim sngJambBase As Single = 0
    If Not cstrJambBase = "" Then sngJambBase = Frac2Num(cstrJambBase)
    Dim strEndCapOption As String = "No"
    If sngJambDim <> sngJambBase And Not blnIsBowBay Then
      strEndCapOption = "Yes"
    ElseIf sngJambDim > 4.5625 And (blnCasementBow Or blnDHBay Or blnSHBay) Then
      strEndCapOption = "Yes"
    ElseIf sngJambDim > 4.5625 And blnCasementBay Then
      strEndCapOption = "Yes"
    End If
    ' Starts as a single space. Over the distinct windowsets it takes the code of the last one
    ' whose Shape is listed, and it keys only the 207 radius-head deduction lookup, so an unlisted
    ' shape is looked up with " ".
    Dim strPriceBookType As String = " "
    For Each wndSets As Windowset In DistinctSashSmgWindowsets
      Select Case wndSets.Shape
        Case WeltaRia.WindowTypes.OCorner '"A",12
          strPriceBookType = "A"
        Case WeltaRia.WindowTypes.OCornerReversed '"A2",14
          strPriceBookType = "A2"
        Case WeltaRia.WindowTypes.BowBay '"B",20
          strPriceBookType = "B"
        Case WeltaRia.WindowTypes.SquareBay '"C",13
          strPriceBookType = "C"
        Case WeltaRia.WindowTypes.BayAWarped ', "C2",15
          strPriceBookType = "C2"
        Case WeltaRia.WindowTypes.BayDWarped ', "C2",17
          strPriceBookType = "C2"
        Case WeltaRia.WindowTypes.RakedBay '"D",25
          strPriceBookType = "D"
        Case WeltaRia.WindowTypes.BayAMiter '"E",8
          strPriceBookType = "E"
        Case WeltaRia.WindowTypes.Radius '"G",4
          strPriceBookType = "G"
        Case WeltaRia.WindowTypes.SquareBowBay, WeltaRia.WindowTypes.SquareBowBayR ', "H",26,27
          strPriceBookType = "H"
        Case WeltaRia.WindowTypes.RakedBowBay '"I",21
          strPriceBookType = "I"
        Case WeltaRia.WindowTypes.RakedBowBayR '"I2",22
          strPriceBookType = "I2"
        Case WeltaRia.WindowTypes.TriangleBay '"J",18
          strPriceBookType = "J"
        Case WeltaRia.WindowTypes.BayCWarped '"J2", 16
          strPriceBookType = "J2"
        Case WeltaRia.WindowTypes.TriangleRadius '"K",3
          strPriceBookType = "K"
        Case WeltaRia.WindowTypes.SpecialShape, WeltaRia.WindowTypes.OldSpecialShape '"K2",11,5
          strPriceBookType = "K2"
        Case WeltaRia.WindowTypes.GableShape '"L",6
          strPriceBookType = "L"
        Case WeltaRia.WindowTypes.ArchedTop '"M",1
          strPriceBookType = "M"
      End Select
    Next

    If blnIsVinyl = True Then
      If strReturn = "Jamb Finish" Then
        ' The price is set only for a finish that is neither "Unfinished" nor empty, and never for
        ' a bow-bay root window. Otherwise x stays 0.
        If Not (cstrFinish = "Unfinished" Or cstrFinish = "") And Not blnIsBowBay Then
          If cstrFinish <> "Primed" And Not blnIsRadiusHead And Not cstrSpecies = "Custom" Then
            ' Non-primed finishes use factor 403. Every branch multiplies and then rounds upward
            ' on a 0.05 step.
            Dim sngSpecModiFactor As Single = oWindow.LookupPricingAttr(AppliedPriceBook, "403", "-", "-", intPricebookID)
            x = SharedLibrary.MathHelpers.Round((sngCustomValue * sngSpecModiFactor), 0.05, GeneralMath.RoundDirection.Up)
          ElseIf cstrFinish <> "Primed" And Not blnIsRadiusHead And cstrSpecies = "Custom" Then
            Dim sngSpecModiFactor As Single = oWindow.LookupPricingAttr(AppliedPriceBook, "403", "-", "-", intPricebookID)
            ' A custom species adds the surcharge before scaling. For example, surcharge 5 plus
            ' base 20 gives 25, and a factor of 1.1 makes 27.5 before rounding.
            x = SharedLibrary.MathHelpers.Round(((sngSpecSurCharge + sngCustomValue) * sngSpecModiFactor), 0.05, GeneralMath.RoundDirection.Up)
          ElseIf blnIsRadiusHead And (Not blnIsStandardRoundTop Or oWindow.Shape = WindowTypes.BowBay _
                                  Or oWindow.Shape = WindowTypes.RakedBay) And cstrFinish <> "Primed" _
                                  And Not cstrSpecies = "Custom" Then
            ' The radius-head deduction comes from code 207, keyed by the shape code, and is
            ' subtracted before scaling. For example, base 20 minus 3 gives 17, and a factor of
            ' 1.1 makes 18.7. The custom-species branch that follows takes no deduction.
            Dim sngRaduisHeadDedut As Single = DataAccess.LookupPricingAttr(strPriceBookType, "207", "-", "-", intPricebookID)
            Dim sngSpecModiFactor1 As Single = oWindow.LookupPricingAttr(AppliedPriceBook, "403", "-", "-", intPricebookID)
            sngCustomValue = sngCustomValue - sngRaduisHeadDedut
            x = SharedLibrary.MathHelpers.Round((sngCustomValue * sngSpecModiFactor1), 0.05, GeneralMath.RoundDirection.Up)
          ElseIf blnIsRadiusHead And (Not blnIsStandardRoundTop Or oWindow.Shape = WindowTypes.BowBay _
                                  Or oWindow.Shape = WindowTypes.RakedBay) And cstrFinish <> "Primed" _
                                  And cstrSpecies = "Custom" Then
            Dim sngSpecModiFactor2 As Single = oWindow.LookupPricingAttr(AppliedPriceBook, "403", "-", "-", intPricebookID)
            x = SharedLibrary.MathHelpers.Round(((sngSpecSurCharge + sngCustomValue) * sngSpecModiFactor2), 0.05, GeneralMath.RoundDirection.Up)
          ElseIf cstrFinish <> "Primed" And Not cstrSpecies = "Custom" Then
            Dim sngSpecModiFactor3 As Single = oWindow.LookupPricingAttr(AppliedPriceBook, "403", "-", "-", intPricebookID)
            x = SharedLibrary.MathHelpers.Round((sngCustomValue * sngSpecModiFactor3), 0.05, GeneralMath.RoundDirection.Up)
          ElseIf cstrFinish <> "Primed" And cstrSpecies = "Custom" Then
            Dim sngSpecModiFactor4 As Single = oWindow.LookupPricingAttr(AppliedPriceBook, "403", "-", "-", intPricebookID)
            x = SharedLibrary.MathHelpers.Round(((sngSpecSurCharge + sngCustomValue) * sngSpecModiFactor4), 0.05, GeneralMath.RoundDirection.Up)
          ElseIf Not blnIsRadiusHead And cstrSpecies <> "Custom" Then
            Dim sngSpecModiFactor As Single = oWindow.LookupPricingAttr(AppliedPriceBook, "404", "-", "-", intPricebookID)
            x = SharedLibrary.MathHelpers.Round((sngCustomValue * sngSpecModiFactor), 0.05, GeneralMath.RoundDirection.Up)
          ElseIf Not blnIsRadiusHead And cstrSpecies = "Custom" Then
            Dim sngSpecModiFactor As Single = oWindow.LookupPricingAttr(AppliedPriceBook, "404", "-", "-", intPricebookID)
            x = SharedLibrary.MathHelpers.Round(((sngSpecSurCharge + sngCustomValue) * sngSpecModiFactor), 0.05, GeneralMath.RoundDirection.Up)
          ElseIf blnIsRadiusHead And (Not blnIsStandardRoundTop Or oWindow.Shape = WindowTypes.BowBay _
                                  Or oWindow.Shape = WindowTypes.RakedBay) And cstrSpecies <> "Custom" Then
            ' The same 207 deduction applies to a primed radius head that passes the shape test.
            Dim sngRaduisHeadDedut1 As Single = DataAccess.LookupPricingAttr(strPriceBookType, "207", "-", "-", intPricebookID)
            Dim sngSpecModiFactor1 As Single = oWindow.LookupPricingAttr(AppliedPriceBook, "404", "-", "-", intPricebookID)
            sngCustomValue = sngCustomValue - sngRaduisHeadDedut1
            x = SharedLibrary.MathHelpers.Round((sngCustomValue * sngSpecModiFactor1), 0.05, GeneralMath.RoundDirection.Up)
          ElseIf blnIsRadiusHead And (Not blnIsStandardRoundTop Or oWindow.Shape = WindowTypes.BowBay _
                                  Or oWindow.Shape = WindowTypes.RakedBay) And cstrSpecies = "Custom" Then
            Dim sngSpecModiFactor2 As Single = oWindow.LookupPricingAttr(AppliedPriceBook, "404", "-", "-", intPricebookID)
            x = SharedLibrary.MathHelpers.Round(((sngSpecSurCharge + sngCustomValue) * sngSpecModiFactor2), 0.05, GeneralMath.RoundDirection.Up)
          Else
            ' Reached only by a primed radius head that fails the shape test, which is scaled by
            ' 404 without the surcharge even when the species is Custom.
            Dim sngSpecModiFactor3 As Single = oWindow.LookupPricingAttr(AppliedPriceBook, "404", "-", "-", intPricebookID)
            x = SharedLibrary.MathHelpers.Round((sngCustomValue * sngSpecModiFactor3), 0.05, GeneralMath.RoundDirection.Up)
          End If
        End If
      End If
    End If
    ' The Vivante add-on runs whether or not the vinyl branch ran. A depth of exactly 4.0625 does
    ' not qualify.
    If blnIsVivante = True AndAlso sngJambDim > 4.0625 AndAlso Not cstrInteriorFrameFinish = "Unfinished" And Not cstrInteriorFrameFinish = "" Then
      Dim sngPercentToAddBack As Single = wnd.LookupPricingAttr("Finish Material Cost Multiplier", "1667", "-", "-", intPricebookID)
      Dim sngJambWidth As Single = oWindow.Width
      Dim sngJambHeight As Single = oWindow.Height
      ' Uses oWindow's size. For width 36 and height 48, this gives (84)*2/12 = 14, and the side
      ' figure is (36+96)/12 = 11.
      Dim sngTopBottomPerim As Single = (sngJambWidth + sngJambHeight) * 2 / 12
      Dim sngSidePerim As Single = (sngJambWidth + sngJambHeight * 2) / 12
      ' The depth beyond base, plus 1, is scaled by 12/144 and the perimeter. For depth 6 and base
      ' 4.5625 this gives 2.4375*12/144 = 0.203125, times 14 = 2.84375.
      Dim sngTopBottomSF As Single = (sngJambDim - sngJambBase + 1) * 12 / 144 * sngTopBottomPerim
      Dim sngSideSF As Single = (sngJambDim - sngJambBase + 1) * 12 / 144 * sngSidePerim
      ' The non-door case uses the top-and-bottom area, and the door case uses the side area. The
      ' three lookups are the same in both cases.
      If Not strExtRangeValue = "Door" Then
        sngTotFinish = wnd.LookupPricingAttr(cstrInteriorFrameFinish, "1665", "-", "-", intPricebookID)
        sngSpecFinishMod = wnd.LookupPricingAttr("Extension Jamb", "1666", "-", "-", intPricebookID)
        ' The cost is the area times the 1665 rate for the interior frame finish, times the 1666
        ' extension jamb modifier, times the 1667 multiplier read above.
        sngAddlJambCost = sngTopBottomSF * sngTotFinish * sngSpecFinishMod * sngPercentToAddBack
      Else
        sngTotFinish = wnd.LookupPricingAttr(cstrInteriorFrameFinish, "1665", "-", "-", intPricebookID)
        sngSpecFinishMod = wnd.LookupPricingAttr("Extension Jamb", "1666", "-", "-", intPricebookID)
        sngAddlJambCost = sngSideSF * sngTotFinish * sngSpecFinishMod * sngPercentToAddBack
      End If
      ' The add-on is rounded upward on a step of 1, unlike the 0.05 step used for x.
      sngAddlJambCost = SharedLibrary.MathHelpers.Round(sngAddlJambCost, 1, GeneralMath.RoundDirection.Up)
    End If

    Select Case strReturn
      Case "Jamb Finish"
        ' Adds the vinyl price and the Vivante add-on, and either one may be 0.
        Return x + sngAddlJambCost
    End Select
    ' Any other strReturn reaches this line, and Nothing converted to Single is 0.
    Return Nothing
  End Function

#End Region

End Class
