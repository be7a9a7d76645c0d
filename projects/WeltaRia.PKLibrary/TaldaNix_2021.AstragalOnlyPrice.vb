' Computes three astragal price components for one window: a base astragal price, a wood species
' upcharge and a finish upcharge. Each function independently reads the window's configuration
' answers through CSSharedFunctions, gets the price book ID from the library object and passes it
' as the last key to every pricing lookup. The species and finish functions turn the sash height
' from the "CalculateSashOSMHeight" custom value into feet and multiply per-foot table prices by
' it. Results are Single amounts rounded to the nearest 0.1, or to 0.05 after an anodized
' multiplier.
Imports TormeVex.GeneralMath
Imports WeltaRia.PKLibrary.SharedLibrary

Partial Public Class TaldaNix_2021
  Inherits VSAPKLibrary

#Region "Astragal Pricing"
  ''' <summary>
  ''' Takes one of two paths. Sliding doors are priced per foot from the "Pricing Lookup" answer.
  ''' Every other unit uses a height bracket, and only when the unit is judged to carry an astragal.
  ''' Otherwise the result stays 0.
  ''' </summary>
  Private Function AstragalOnlyPrice(ByVal oCommon As VSACommon, ByVal oWindow As Window) As Single
    Dim sCenterOpen As Boolean, sComplete As Boolean, HasAstragal_C As Boolean, sConfig As Boolean, sFrench As Boolean, sFrenchLeft As Boolean, sFrenchRight As Boolean, sLooseAstragal As Boolean, sLooseSash As Boolean, sLooseStationary As Boolean, sSlider As Boolean, sNewKDoor As Boolean, sSlidingDoor As Boolean, sSU As Boolean, sULeft As Boolean, sURight As Boolean, sTwoWide As Boolean
    Dim iNum As Integer, sAstragal_Price As Single
    sAstragal_Price = 0
    ' The price book ID keys every pricing lookup below, so lookups follow the book assigned to
    ' this window's library.
    iNum = GetPriceBookID(oWindow.LibraryObject)
    'supercedes Full Astragal
    HasAstragal_C = CSSharedFunctions.CC_IsCustomHeightUnit(oWindow)
    Dim sSize As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Unit", "Nominal Size", False)
    Dim sSashMaterial As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Unit", "Sash Material")
    Dim sPanelStyle As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Unit", "Panel Style")
    Dim sMineralFillerFinished As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Unit", "Panel Thickness")
    Dim sSashSpecies As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Species-Finish-Color", "Sash Species")
    Dim sSeries As String = oWindow.SeriesName
    Dim sHingeStyle As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Unit", "Hinging")
    Dim sOperation As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Unit", "Operation")
    Dim sLookup As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Unit", "Pricing Lookup", False)
    Dim sAstragalAster As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Hardware-Accessories", "With Astragal")
    Dim sAstragal As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Hardware-Accessories", "Astragal")
    Dim sAstragalType As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Hardware-Accessories", "Astragal Type")

    sFrenchLeft = CSSharedFunctions.CC_IsFrenchHingedLeft(oWindow)
    sFrenchRight = CSSharedFunctions.CC_IsFrenchHingedRight(oWindow)
    sFrench = CSSharedFunctions.CC_IsFrenchHinged(oWindow)
    sTwoWide = CSSharedFunctions.CC_IsTwoWide(oWindow)
    sSlidingDoor = CSSharedFunctions.CC_IsSlidingDoor(oWindow)
    sConfig = CSSharedFunctions.CC_IsFoldingDoorOrWindow(oWindow)
    sSlider = CSSharedFunctions.CC_IsMultiSlide(oWindow)
    sCenterOpen = CSSharedFunctions.CC_IsCenterOpen(oWindow)
    sNewKDoor = CSSharedFunctions.CC_IsNewKDoorPanels(oWindow)
    sComplete = CSSharedFunctions.CC_IsCompleteUnit(oWindow)
    sLooseSash = CSSharedFunctions.CC_IsLooseSash(oWindow)
    sLooseAstragal = CSSharedFunctions.CC_IsLooseAstragal(oWindow)
    sLooseStationary = CSSharedFunctions.CC_IsLooseStationaryAstragal(oWindow)
    sSU = CSSharedFunctions.CC_IsSUAll(oWindow)
    sULeft = CSSharedFunctions.CC_IsSULeft(oWindow)
    sURight = CSSharedFunctions.CC_IsSURight(oWindow)


    ' A custom panel style short-circuits to 0 before any height or lookup work, for sliding and
    ' non-sliding units alike.
    If sPanelStyle.Contains("Custom Panel Style") Then
      Return 0
    End If
    Dim sAstragal_H As Single = 0
    If (Not sSlidingDoor) Then
      ' For non-fiberglass sashes the height is the first sash subunit's Height. With no sash
      ' subunits it stays 0, which still falls into the lowest bracket.
      If sSashMaterial <> "Fiberglass" Then
        Dim sSashes As WindowList = oWindow.SubUnits.GetByType(SubUnitTypes.ubtSash)
        If sSashes.Count > 0 Then
          sAstragal_H = sSashes.Item(0).Height
        End If
      Else
        ' Fiberglass defaults to 80 (the 6-8 bracket). Only new K-door panels replace it with the
        ' computed sash height.
        sAstragal_H = 80
        If sNewKDoor Then
          sAstragal_H = CSSharedFunctions.CustomValue("CalculateSashOSMHeight", oWindow.ParentCommon, oWindow)
        End If
      End If

      Dim sAstragal_P As Boolean = False

      ' An astragal is present when it is loose or loose-stationary, when "With Astragal" is
      ' "Yes", or when a complete folding or multi-slide unit opens at the center. A loose sash
      ' counts only when "Astragal" is "Yes" and a type is chosen.
      If sLooseAstragal Or sLooseStationary Or sAstragalAster = "Yes" Or (sComplete = True And (sConfig Or sSlider) And sCenterOpen) Then
        sAstragal_P = True
      ElseIf (sLooseSash = True And sAstragal = "Yes" And sAstragalType <> "") Then
        sAstragal_P = True
      End If

      If sAstragal_P = True Then
        ' The material column defaults to the sash material. The type text can override it, and
        ' "Wood" is checked before "Aluminum", so a type containing both maps to "Wood".
        Dim sAstragalMaterial As String = sSashMaterial
        If sAstragalType.Contains("Wood") Then
          sAstragalMaterial = "Wood"
        ElseIf sAstragalType.Contains("Aluminum") Then
          sAstragalMaterial = "Extruded"
        End If

        ' Heights up to 80, 84 and 96 each read a flat price from their own table. Above 96 the
        ' table value is per foot: for example, 102 gives 102/12 = 8.5 feet times that value.
        If sAstragal_H <= 80 Then
          sAstragal_Price = DataAccess.LookupPricingAttr("XD Panel Only Astragal 6-8 2017", "0", sAstragalMaterial, "", iNum)
        ElseIf sAstragal_H <= 84 Then
          sAstragal_Price = DataAccess.LookupPricingAttr("XD Panel Only Astragal 7-0 2017", "0", sAstragalMaterial, "", iNum)
        ElseIf sAstragal_H <= 96 Then
          sAstragal_Price = DataAccess.LookupPricingAttr("XD Panel Only Astragal 8-0 2017", "0", sAstragalMaterial, "", iNum)
        Else
          Dim sFeet = sAstragal_H / 12
          sAstragal_Price = DataAccess.LookupPricingAttr("XD Panel Only Astragal over 8-0 2017", "0", sAstragalMaterial, "", iNum)
          sAstragal_Price = sFeet * sAstragal_Price
        End If

        ' The custom-height charge (attribute 512) is added only in the flat-price brackets, never
        ' for heights over 96.
        If sAstragal_H <= 96 And HasAstragal_C Then
          sAstragal_Price += DataAccess.LookupPricingAttr("Yes", "512", "-", "-", iNum)
        End If
      End If
    End If

    ' This path replaces any height and price set above, and it runs whether or not an astragal
    ' was detected.
    If sSlidingDoor Then

      'Get Sash Height
      sAstragal_H = CSSharedFunctions.CustomValue("CalculateSashOSMHeight", oCommon, oWindow)
      sAstragal_H = sAstragal_H / 12
      ' Feet are rounded to the nearest 0.05 before multiplying: 82 inches gives 6.833 feet, which
      ' becomes 6.85.
      sAstragal_H = MathHelpers.Round(sAstragal_H, 0.05, RoundDirection.Nearest)

      'Look it up in the tables
      sAstragal_Price = DataAccess.LookupPricingAttr("GA Astragal Per Foot 2017", "0", sLookup, "", iNum)

      'Multiply per foot price by height
      sAstragal_Price = sAstragal_Price * sAstragal_H

      ' The final per-foot product is rounded to the nearest 0.1.
      sAstragal_Price = MathHelpers.Round(sAstragal_Price, 0.1, RoundDirection.Nearest)

    End If

    Return sAstragal_Price

  End Function
  ''' <summary>
  ''' Prices a species upgrade as a per-foot attribute (code 171) times the sash height in feet.
  ''' Complete folding or multi-slide units that do not open at the center get 0, which is the
  ''' opposite case from the center-open astragal rule in AstragalOnlyPrice.
  ''' </summary>
  Private Function AstragalSpeciesPrice(ByVal oCommon As VSACommon, ByVal oWindow As Window) As Single
    Dim sConfig As Boolean, sComplete As Boolean, sSC As Boolean, sSlider As Boolean, sSlidingDoor As Boolean

    Dim sSpeciesComponentPrice As Single = 0
    Dim iNum As Integer = GetPriceBookID(oWindow.LibraryObject)

    'Question Values
    Dim sSpeciesChange As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Species-Finish-Color", "Change Species")
    Dim sSpecies As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Species-Finish-Color", "Species")
    Dim sSeries As String = oWindow.SeriesName
    Dim sLookup As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Unit", "Pricing Lookup", False)
    Dim sSashFinish As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Species-Finish-Color", "Interior Sash Finish")

    'Block Constants
    Dim sItem_species As String

    sItem_species = ""
    sSlidingDoor = CSSharedFunctions.CC_IsSlidingDoor(oWindow)
    sConfig = CSSharedFunctions.CC_IsFoldingDoorOrWindow(oWindow)
    sSlider = CSSharedFunctions.CC_IsMultiSlide(oWindow)
    sSC = CSSharedFunctions.CC_IsCenterOpen(oWindow)
    sComplete = CSSharedFunctions.CC_IsCompleteUnit(oWindow)

    If sComplete = True And (sConfig Or sSlider) And (Not sSC) Then
      Return 0
    End If

    Dim sSpeciesSashRatio As Single = 0

    'Get Sash Height
    sSpeciesSashRatio = CSSharedFunctions.CustomValue("CalculateSashOSMHeight", oCommon, oWindow)
    ' Inches become feet without rounding, unlike the sliding-door path in AstragalOnlyPrice. For
    ' example, 96 inches gives 8.
    sSpeciesSashRatio = sSpeciesSashRatio / 12

    'Wood Sash Species Pricing

    sItem_species = sSpecies

    ' Pine and a blank species carry no upcharge, so the price stays 0 and rounding leaves it 0.
    If (sSpecies <> "Pine") And (sSpecies <> "") Then
      sSpeciesComponentPrice = oWindow.LookupPricingAttr(sItem_species, "171", "-", "-", iNum)
      sSpeciesComponentPrice = sSpeciesComponentPrice * sSpeciesSashRatio
    End If

    sSpeciesComponentPrice = MathHelpers.Round(sSpeciesComponentPrice, 0.1, RoundDirection.Nearest)

    Return sSpeciesComponentPrice

  End Function
  ''' <summary>
  ''' Returns an interior finish part plus an exterior finish part, each a per-foot attribute (code
  ''' 579, "Astragal" column) times the sash height in feet. It uses the same early return as the
  ''' species price.
  ''' </summary>
  Private Function AstragalFinishPrice(ByVal oCommon As VSACommon, ByVal oWindow As Window) As Single
    Dim sConfig As Boolean, sComplete As Boolean, sSC As Boolean, sSlidingDoor As Boolean, sSlider As Boolean, sExterior As Boolean

    Dim sFsp As Single = 0
    Dim sFex As Single = 0
    Dim sFbm As Single = 0
    Dim iNum As Integer = GetPriceBookID(oWindow.LibraryObject)

    'Question Values
    Dim sSeries As String = oWindow.SeriesName
    Dim sLookup As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Unit", "Pricing Lookup", False)
    Dim sSashFinish_Interior As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Species-Finish-Color", "Interior Sash Finish")
    Dim sSashColor_Interior As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Species-Finish-Color", "Interior Sash Color")
    Dim sSashFinish_Exterior As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Species-Finish-Color", "Exterior Sash Finish")
    Dim sSashColor_Exterior As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Species-Finish-Color", "Exterior Sash Color")

    'Block Constants
    Dim sItem_species As String
    Dim sItem_code3 As String

    sItem_species = ""
    sSlidingDoor = CSSharedFunctions.CC_IsSlidingDoor(oWindow)
    sConfig = CSSharedFunctions.CC_IsFoldingDoorOrWindow(oWindow)
    sSlider = CSSharedFunctions.CC_IsMultiSlide(oWindow)
    sSC = CSSharedFunctions.CC_IsCenterOpen(oWindow)
    sExterior = CSSharedFunctions.CC_IsExteriorDoor(oWindow)
    sComplete = CSSharedFunctions.CC_IsCompleteUnit(oWindow)

    If sComplete = True And (sConfig Or sSlider) And (Not sSC) Then
      Return 0
    End If

    Dim sAstrValue As Single = 0

    'Get Sash Height
    sAstrValue = CSSharedFunctions.CustomValue("CalculateSashOSMHeight", oCommon, oWindow)
    sAstrValue = sAstrValue / 12

    ' The fourth lookup key is "-" unless the interior is a colored prefinish in one of the two
    ' whites, which selects the "white" row.
    sItem_code3 = "-"

    If (sSashFinish_Interior = "Colored Prefinish") AndAlso ((sSashColor_Interior = "Bright White") Or (sSashColor_Interior = "Ultra Pure White")) Then
      sItem_code3 = "white"
    End If

    If (sSashFinish_Interior <> "Unfinished") And (sSashFinish_Interior <> "") Then
      sFsp = oWindow.LookupPricingAttr(sSashFinish_Interior, "579", "Astragal", sItem_code3, iNum)
      sFsp = sFsp * sAstrValue

      ' A K-Kron2 interior is charged at 1.5 times the per-foot result, and this happens before
      ' rounding.
      If (sSashFinish_Interior = "K-Kron2") Then
        sFsp = sFsp * 1.5
      End If

      sFsp = MathHelpers.Round(sFsp, 0.1, RoundDirection.Nearest)
    End If
    ' Not binds tighter than Or, so the exterior block is skipped only for a sliding door with a
    ' K-Kron2 or KP2 Primed exterior that is not also a folding, multi-slide or exterior door.
    If Not (sSlidingDoor And (sSashFinish_Exterior = "K-Kron2" Or sSashFinish_Exterior = "KP2 Primed")) _
    Or (sConfig Or sSlider Or sExterior) Then

      ' Unfinished, blank, Polyester and Primed Latex exteriors add nothing here. A finish
      ' containing "70%" is priced only when the series contains "Custom", and then it uses the
      ' K-Kron2 row.
      If (sSashFinish_Exterior <> "Unfinished") And (sSashFinish_Exterior <> "") And _
      (sSashFinish_Exterior <> "Polyester") And (sSashFinish_Exterior <> "Primed Latex") _
      And Not (sSashFinish_Exterior.Contains("70%") And Not sSeries.Contains("Custom")) Then
        Dim extItemCode As String = sSashFinish_Exterior
        If sSashFinish_Exterior.Contains("70%") And sSeries.Contains("Custom") Then
          extItemCode = "K-Kron2"
        End If
        sFex = oWindow.LookupPricingAttr(extItemCode, "579", "Astragal", "-", iNum)
        sFex = sFex * sAstrValue
        sFex = MathHelpers.Round(sFex, 0.1, RoundDirection.Nearest)
      End If

      ' Custom series scale the exterior amount by attribute 31, with Anodized reading the K-Kron2
      ' row. If no base amount was set above, sFex is 0 and stays 0.
      If sSeries.Contains("Custom") Then
        Dim extItemCode As String = sSashFinish_Exterior
        If sSashFinish_Exterior = "Anodized" And sSeries.Contains("Custom") Then
          extItemCode = "K-Kron2"
        End If
        sFex *= oWindow.LookupPricingAttr(extItemCode, "31", "-", "-", iNum)
        sFex = MathHelpers.Round(sFex, 0.1, RoundDirection.Nearest)
      End If

      ' An anodized exterior is multiplied again, then rounded to 0.05. Champagne and Auburn use a
      ' series-keyed attribute 22, and other series use the anodized multiplier table keyed by the
      ' pricing lookup answer.
      If sSashFinish_Exterior = "Anodized" Then
        Dim sTemp As Single = 0
        If sSeries <> "Champagne" And sSeries <> "Auburn" Then
          sTemp = DataAccess.LookupPricingAttr("Exterior Finish Multiplier - Anodized 2017", "0", sLookup, "", iNum)
          sFex = sFex * sTemp
          sFex = MathHelpers.Round(sFex, 0.05, RoundDirection.Nearest)
        ElseIf sSeries = "Champagne" Or sSeries = "Auburn" Then
          sTemp = DataAccess.LookupPricingAttr(sSeries, "22", "-", "-", iNum)
          sFex = sFex * sTemp
          sFex = MathHelpers.Round(sFex, 0.05, RoundDirection.Nearest)
        End If
      End If
    End If

    ' The interior and exterior parts are each already rounded, so their sum is returned without
    ' further rounding.
    sFbm = sFsp + sFex

    Return sFbm

  End Function
#End Region
End Class
