Option Strict Off
Option Explicit On

Imports WeltaRia

Partial Public Class TaldaNix_2021 : Inherits VSAPKLibrary


    ''' <summary>
    ''' Prices one glass subunit with a cubic polynomial in width plus height, using
    ''' coefficients from the top-level unit's price book.
    ''' </summary>
    Private Function MagnumBasePriceByFormula(oCommon As VSACommon, oGlassSU As Window) As Single

        Dim oUnit As Window         'used for Pricing Model and price book pointing
        Dim nPriceBookID As Integer 'price book ID
        Dim oGlassList As WindowList
        Dim oGlassSubUnit As Window     ' glass subunit 
        Dim dAdjustment As Double
        Dim dFormula As Double
        Dim dTempA_1, dTempB_1, dTempC_1, dTempE_1 As Double
        Dim dTempD_1 As Single
        Dim dAddOn_1, dAddOn_2, dAddOn_3, dWidth_1, dHeight_1, dGlassTotal_1 As Single
        Dim dAddOnHolder_1, dAddOnHolder_2, dAddOnHolder_3, dAddOnTotal_1 As Single
        Dim dExposedGlassHeight_1 As Single 'exposed glass height added by the glass endcaps
        Dim dExposedGlassWidth_1 As Single 'exposed glass width added by the glass endcaps
        'Initialize the values in case they are not
        Dim bIsCustomSizeUnit, bIsSashKit As Boolean
        Dim strCustomSize_1, strUIAttr_1, strSeriesName_1, strSeriesID_1 As String
        Dim sAdjustment, sUIcharge1, sUIcharge2, sUIcharge3 As Single
        MagnumBasePriceByFormula = 0
        Dim sAddOn_1, sAddOn_2, sAddOn_3 As Single
        Dim sExposedGlassHeight_1 As Single = 0 'exposed glass height added by the glass endcaps
        Dim sExposedGlassWidth_1 As Single = 0 'exposed glass width added by the glass endcaps
        Dim sChargeItem As Single = 0
        sExposedGlassHeight_1 = 0
        sExposedGlassWidth_1 = 0
        sUIcharge1 = 0
        sUIcharge2 = 0
        sUIcharge3 = 0
        sAdjustment = 0

        '----------------------------------------------------------------
        'get pricebook ID
        oUnit = oGlassSU    'base price based upon parent's pricemodel
        ' Walk to the top-level window, since its library object and pricing attributes decide
        ' the price book, not the glass subunit's own.
        Do While Not oUnit.ParentWindow Is Nothing
            oUnit = oUnit.ParentWindow
        Loop
        nPriceBookID = GetPriceBookID(oUnit.LibraryObject)
        '----------------------------------------------------------------

        '----------------------------------------------------------------
        'get oGlassList
        oGlassList = New WindowList
        For Each oGlassSubUnit In oUnit.SubUnits
            If oGlassSubUnit.SubUnitName.Contains("Glass") Then
                oGlassList.Add(oGlassSubUnit)
            End If
        Next
        '----------------------------------------------------------------

        strSeriesName_1 = oGlassSU.SeriesName
        strSeriesID_1 = CStr(oGlassSU.SeriesID)

        'determine whether this sub unit is custom size, has sash kits
        bIsCustomSizeUnit = CSSharedFunctions.CC_IsCustomSizeUnit(oGlassSU)
        bIsSashKit = CSSharedFunctions.CC_IsSashKit(oGlassSU)
        'set the series for lookup
        strSeriesName_1 = strSeriesName_1
        'setup some lookup strings for the size charge
        strCustomSize_1 = ""
        strUIAttr_1 = ""
        ' The size key must match the price book rows exactly; the standard and custom rows
        ' hold different coefficients.
        If bIsCustomSizeUnit = False Then
            strCustomSize_1 = "standard size"
        Else
            strCustomSize_1 = "custom size"
        End If

        'determine position based width and height of subunit
        dWidth_1 = oGlassSU.Width
        dHeight_1 = oGlassSU.Height
        'if Sash Kits were added, need to add 2.125 (54mm) to Width and 3.125 inches (79mm) to Height
        If bIsSashKit Then
            dWidth_1 = dWidth_1 + (2.125)
            dHeight_1 = dHeight_1 + (3.125)
        End If

        ' Example: a 30 by 40 unit with sash kits gives 32.125 + 43.125 = 75.25.
        dGlassTotal_1 = dWidth_1 + dHeight_1


        'get charge values from the table
        strUIAttr_1 = "-"
        'UI Charge #1
        strUIAttr_1 = "UIcharge1"
        ' All four lookups share series, "632" and size key, so the coefficients come from the
        ' same price book row set.
        sUIcharge1 = oUnit.LookupPricingAttr(strSeriesName_1, "632", strCustomSize_1, strUIAttr_1, nPriceBookID)
        'UI Charge #2
        strUIAttr_1 = "UIcharge2"
        sUIcharge2 = oUnit.LookupPricingAttr(strSeriesName_1, "632", strCustomSize_1, strUIAttr_1, nPriceBookID)
        'UI Charge #3
        strUIAttr_1 = "UIcharge3"
        sUIcharge3 = oUnit.LookupPricingAttr(strSeriesName_1, "632", strCustomSize_1, strUIAttr_1, nPriceBookID)

        'ADJUSTMENT
        strUIAttr_1 = "Adjustment"
        sAdjustment = oUnit.LookupPricingAttr(strSeriesName_1, "632", strCustomSize_1, strUIAttr_1, nPriceBookID)

        'FORMULAR BASED PRICING
        dFormula = dGlassTotal_1
        dTempA_1 = 3
        dTempB_1 = 2
        ' Example: total 10 with charges 0.01, 0.5, 2 and adjustment 5 gives 10 + 50 + 20 + 5
        ' = 85.
        dTempC_1 = Math.Pow(dFormula, dTempA_1)
        dTempE_1 = Math.Pow(dFormula, dTempB_1)

        'baseprice = UIcharge1 * total^3 + UIcharge2 * total^2 + UIcharge3 * total + adjustment (total = width + height)
        MagnumBasePriceByFormula = (sUIcharge1 * dTempC_1) + (sUIcharge2 * dTempE_1) + (sUIcharge3 * dGlassTotal_1) + sAdjustment
        ' The Double sum has already been narrowed to Single by assigning it to the function
        ' name before rounding.
        MagnumBasePriceByFormula = SharedLibrary.MathHelpers.Round(MagnumBasePriceByFormula, 1, 2)
        Return MagnumBasePriceByFormula

    End Function

End Class
