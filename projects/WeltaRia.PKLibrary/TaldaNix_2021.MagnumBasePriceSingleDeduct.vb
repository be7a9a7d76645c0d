' Prices two window cases from a window's answers and rate tables looked up by price book.
' MagnumBasePriceSingleDeduct rounds glass-size dimensions, turns them into square feet and
' multiplies by a single-glazed deduct rate for the current unit. OversizedVinylSLPatioPrice adds
' three parts: an area-based rough-opening price, a perimeter-based frame price and a corner price
' scaled by area. Its lookup keys come from the series name, the glass and performance answers,
' and a size band. Both functions only read the common question set and the window, and keep no
' state between calls.
Option Strict Off
Option Explicit On

Imports WeltaRia.VSAPKLibrary
Imports ZALDETIA.Widgets.Math
Imports TormeVex.GeneralMath
Imports System.Math
Imports ZALDETIA.Widgets.MathHelpers
Imports System.Object
Imports ZALDETIA.Widgets
Imports reg = WeltaRia.CMDExCustomAttribute
Imports WeltaRia.VSAPKLibrary.TaldaNix_2015


Partial Public Class TaldaNix_2021
    Inherits WeltaRia.VSAPKLibrary

    ''***************************************************************
    ''**
    '*Function: MagnumBasePriceSingleDeduct
    '*Purpose: This will be to Calculate Deduct.
    '** SCR 82178.
    '*Parameters:
    '*oCommon:          VSACommon Object (Common Question Set)
    '*oWindow:          VSAWindow Object (Window to build the answer on)
    '*Returns:  _BasePrice
    '*Called From:
    '*CCAnswers
    '*Date:  2019/02/01
    Private Function MagnumBasePriceSingleDeduct(ByVal oCommon As WeltaRia.VSACommon, ByVal oWindow As WeltaRia.Window) As Single


        Dim _BasePrice As Single = 0
        Dim _SingleBaseDeduct As Single = 0
        Dim _diffSingle As Single = 0
        Dim oWindowTmp As Window
        oWindowTmp = oWindow
        ' The price book ID from the window's library object scopes every rate lookup below, so
        ' the same window can price differently in another book.
        Dim _PriceBookID As Integer = GetPriceBookID(oWindow.LibraryObject)
        Dim _BSHCustomSizeUnit As Boolean = CC_IsCustomSizeUnit(oWindow)
        Dim _BSHCustomHeightUnit As Boolean = CC_IsCustomHeightUnit(oWindow)
        Dim _IsVinyl As Boolean = CC_IsVinyl(oWindow)
        Dim _BSH As Single = CSSharedFunctions.CustomValue("GetNextLargestBSHeight", oCommon, oWindow)
        Dim _TGSW As Single = CSSharedFunctions.CustomValue("GetNextLargestTopGSWidth", oCommon, oWindow)
        Dim _TGSH As Single = CSSharedFunctions.CustomValue("GetNextLargestTopGSHeight", oCommon, oWindow)
        Dim _BGSW As Single = CSSharedFunctions.CustomValue("GetNextLargestBottomGSWidth", oCommon, oWindow)
        Dim _BGSH As Single = CSSharedFunctions.CustomValue("GetNextLargestBottomGSHeight", oCommon, oWindow)

        ' The back-end Unit answer is the key into the deduct table, so the rate depends on which
        ' unit is selected.
        Dim _CurrUnit As String = GetQuestionCurrentBackEndValue(oWindow, "Unit", "Pricing Lookup")

        _SingleBaseDeduct = DataAccess.LookupPricingAttr("Magnum DH Single Glazed Deduct 2017", "0", _CurrUnit, "", _PriceBookID)

        ' Each dimension is rounded up to the next whole inch before the area is taken; the values
        ' are held as Object, so the multiply below is late bound under Option Strict Off.
        Dim _TGSW_PG As Object = SharedLibrary.MathHelpers.Round(_BGSW, 1, RoundDirection.Up)
        Dim _TGSH_PG As Object = SharedLibrary.MathHelpers.Round(_BGSH, 1, RoundDirection.Up)
        Dim _BSH_PG As Object = SharedLibrary.MathHelpers.Round(_TGSH, 1, RoundDirection.Up)
        ' The area is the first value times the sum of the other two, divided by 144 to turn
        ' square inches into square feet. For example, 35.2 rounds to 36, 24.5 to 25 and 23.1 to
        ' 24, giving 36 × 49 / 144 = 12.25.
        _diffSingle = (_TGSW_PG * (_TGSH_PG + _BSH_PG)) / 144
        _diffSingle = SharedLibrary.MathHelpers.Round(_diffSingle, 0.01, RoundDirection.Up) 'temporary rounding up at the next .01 until this is meshed into the existing fractional pricing attribute
        _BasePrice = _diffSingle * _SingleBaseDeduct
        ' The deducted price is rounded up to a whole unit, so 12.25 × 3.1 = 37.975 becomes 38.
        _BasePrice = SharedLibrary.MathHelpers.Round(_BasePrice, 1, RoundDirection.Up)
        MagnumBasePriceSingleDeduct = _BasePrice

    End Function
    Private Function OversizedVinylSLPatioPrice(ByVal oCommon As WeltaRia.VSACommon, ByVal oWindow As WeltaRia.Window) As Single
        Dim oWindowTmp As Window = oWindow
        Dim _IsGSRect As Boolean = False
        Dim _GSShape As GeneralShapeTypes = SharedLibrary.GetGeneralShape(oWindowTmp.Shape)
        _IsGSRect = (_GSShape = GeneralShapeTypes.RECTANGLE)
        Dim _finalprice As Single = 0
        Dim _RO As Single = 0
        Dim _patiopricing As Single = 0
        Dim _SQFT As Single = 0
        Dim _jambs As Single = 0
        _jambs = CSSharedFunctions.CustomValue("CalculateRoughOpeningPerFt4Sides", oCommon, oWindow)
        _SQFT = CSSharedFunctions.CustomValue("CalculateRoughOpeningSQFT", oCommon, oWindow)
        Dim _series As String = oWindow.SeriesID
        Dim _Seriesname As String = oWindow.SeriesName
        Dim _pricebookid As Integer = GetPriceBookID(oWindow.LibraryObject)
        Dim _Perf As String = GetQuestionCurrentBackEndValue(oWindow, "Performance", "Performance", True)
        Dim _Glass As String = GetQuestionCurrentBackEndValue(oWindow, "Glass", "Glass", True)
        Dim IsGSRect As Boolean = CC_IsRectangle(oWindow)
        Dim _Description As Object = " "
        Dim _GlassCode As Object = " "
        Dim _PerfCode As Object = " "
        Dim _Perf2 As String = ""

        ' The glass code is set only for these two series; for any other series it stays a single
        ' space, and the rough-opening lookup is skipped.
        If _Seriesname = "Latitude Series" Or _Seriesname = "Windquest Series" Then
            If _Glass = "Insulated" Or _Glass = "Single Glazed" Then
                _GlassCode = "INS"
            Else
                _GlassCode = "HK"
            End If
        End If

        ' This corner-lookup code is chosen for every series, unlike the glass code above.
        If _Glass <> "Insulated" And _Glass <> "Single Glazed" Then
            _Perf2 = "HK"
        Else
            _Perf2 = "INS"
        End If

        If _Seriesname = "Windquest Series" Then
            If _Perf.Contains("Impact Missile D") Or _Perf.Contains("Hurricane Zone") Then
                _Description = "IPD"
            Else
                _Description = "NI\EP"
            End If

            Dim _GlassCode_wq As String = _GlassCode
            Dim _Description_wq As String = _Description
        End If

        ' The size band is the first threshold the rough-opening square footage fits under. For
        ' example, 15 sq ft gives "17" for Latitude and "19" for Windquest, and anything above the
        ' top threshold gives "999".
        If _Seriesname = "Latitude Series" Then
            If _SQFT <= 11 Then
                _PerfCode = "11"
            ElseIf _SQFT <= 17 Then
                _PerfCode = "17"
            ElseIf _SQFT <= 27 Then
                _PerfCode = "27"
            Else
                _PerfCode = "999"
            End If
        ElseIf _Seriesname = "Windquest Series" Then
            If _SQFT <= 19 Then
                _PerfCode = "19"
            Else
                _PerfCode = "999"
            End If

        End If

        If _GlassCode <> " " And _PerfCode <> "  " Then
            If _Seriesname = "Latitude Series" Then
                _RO = oWindow.LookupPricingAttr(_GlassCode, "87 ", _PerfCode, "-", _pricebookid)
            ElseIf _Seriesname = "Windquest Series" Then
                ' Windquest is looked up only for rectangles, so a non-rectangular Windquest
                ' window keeps a rough-opening rate of zero.
                If IsGSRect Then
                    _RO = oWindow.LookupPricingAttr(_GlassCode, "88 ", _Description, _PerfCode, _pricebookid)
                End If
            End If
        End If

        ' The looked-up value is treated as a per-square-foot rate and scaled by the rough-opening
        ' area.
        _RO = _RO * _SQFT

        If _Seriesname = "Latitude Series" Then
            _patiopricing = DataAccess.LookupPricingAttr("Geo-Radius PF Vinyl Rect Latitude SPT", "0", _series, "", _pricebookid)
        ElseIf _Seriesname = "Windquest Series" Then
            _patiopricing = DataAccess.LookupPricingAttr("Geo-Radius PF Vinyl Rect Windquest", "0", _series, "", _pricebookid)
        End If

        ' The series rate is multiplied by the four-sided rough-opening footage; for other series
        ' it stays zero.
        _patiopricing = _patiopricing * _jambs

        '293 = Whole Vinyl Welded Corners
        Dim _context As String = "TE"
        Dim _builddscnt As String = "N"
        Dim _cornerprice As Single
        _cornerprice = DataAccess.LookupPricingAttr(_Perf2, "293", _context, _builddscnt, _pricebookid)

        'Thermal Spacer Adapter (TSA)
        Dim _multiplier As Single
        ' The corner rate is applied per square foot and rounded up to the next half unit, so 20
        ' sq ft at 1.23 gives 24.6 and becomes 25.
        _multiplier = SharedLibrary.MathHelpers.Round(_SQFT * _cornerprice, 0.5, RoundDirection.Up)

        ' For series other than Latitude and Windquest, the first two terms are zero and only the
        ' corner part remains.
        _finalprice = _patiopricing + _RO + _multiplier
        OversizedVinylSLPatioPrice = _finalprice

    End Function
End Class
