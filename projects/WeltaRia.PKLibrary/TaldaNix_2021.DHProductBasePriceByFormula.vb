' Computes a formula-based base price for a hung, sash, studio, transom or sliding window
' sub-unit. It climbs from the glass sub-unit to the root window, which supplies the price book,
' question answers, custom size values and every pricing lookup. It then classifies the unit with
' the CSSharedFunctions predicates and builds a lookup key in strSeriesCollection from model, sash
' split and size bands. Three polynomial coefficients and an adjustment are fetched under that key
' and applied to a width-plus-height measure, after which jambliner, XL, oversize and special-size
' charges are added or deducted and the total is rounded up. Later surcharge lookups overwrite
' strSeriesCollection and the coefficient variables, so the main formula lookups must run before
' them.
Imports TormeVex
Imports ZALDETIA.DataAccessInterface
Imports WeltaRia
Imports WeltaRia.PKLibrary.SharedLibrary

Partial Public Class TaldaNix_2021 : Inherits VSAPKLibrary

    ' DH Products
    Private Function DHProductBasePriceByFormula(ByVal oCommon As VSACommon, ByVal oGlassSU As Window) As Single
        ' Holds the CC_IsSUAll result; its only effect is on the jambliner hardware step, where it
        ' lets field-service sash units still receive the charge.
        Dim bHUB3115455_Bugfix As Boolean
        ''Slider 
        Dim bIs2Pnl As Boolean
        ' Unit-type flags: some are filled from CSSharedFunctions predicates, and the sash-split
        ' flags further down are derived from the Sash Split dimension.
        Dim bIsTriSlider As Boolean
        Dim bIsDoubleHung As Boolean
        Dim bIsSingleHung As Boolean
        Dim bIsDoubleHungBay As Boolean
        Dim bIsSingleHungBay As Boolean
        Dim bIsSashKit As Boolean
        Dim bIsDHStudioSameSizeAsDH As Boolean
        Dim bIsDHStudio As Boolean
        Dim bIsDHTransom As Boolean
        Dim bIsSlider As Boolean
        Dim bIsSHStudio As Boolean
        Dim bIsOriel As Boolean
        Dim bIsGliderArch As Boolean
        Dim bIsPictureOfDHBay As Boolean
        Dim bIsPictureOfSHBay As Boolean
        Dim bIsPocketWindow As Boolean
        Dim bIsDoubleSlider As Boolean
        Dim bIsStandardSizeBay As Boolean
        Dim bIsCustomHeightUnit As Boolean
        Dim bIsCustomSizeUnit As Boolean
        Dim bIsRemodSize As Boolean
        ''
        Dim bIsLooseFrame As Boolean
        Dim bIsLooseSash As Boolean
        Dim bIsTripleSlider As Boolean
        Dim bIsHurricaneSlider As Boolean
        Dim bIsQuadSlider As Boolean
        Dim bIsFieldService As Boolean
        Dim bIsTriplePocketWindow As Boolean
        Dim bIsQuadPocketWindow As Boolean
        Dim bIsQuadHungBay As Boolean
        ' Top, bottom and center flags pick which sash of a loose-sash or slider unit is being
        ' priced.
        Dim bIsSUTop As Boolean
        Dim bIsSUBottom As Boolean
        Dim bIsSUCenter As Boolean
        Dim bIsSingleSliding As Boolean
        Dim bIsDoubleSliding As Boolean
        Dim bIsTripleSliding As Boolean
        Dim bIsQuadSliding As Boolean
        Dim bIsDoubleHungBSlider As Boolean
        Dim bIsCombinationProducts As Boolean
        Dim bIsStnSH As Boolean
        ' Taken from the root window's library object and passed to every pricing lookup so all
        ' prices come from the same book.
        Dim iPriceBookID As Integer
        ' Returned Prices
        Dim dblTotalPriceByFormula As Single = 0
        'DH Variables' 
        Dim dblSU_HungWidth As Single = 0
        Dim dblSU_HungHeight As Single = 0
        ' Both are filled from the first mullion sub-unit of the glass sub-unit and stay 0 when
        ' there is none.
        Dim dblSU_Width As Single
        Dim dblSU_Height As Single
        Dim dblX_Pts As Double
        Dim dblY_Pts As Double
        Dim dblW_Factor As Double
        Dim dblZ_Factor As Single
        Dim dblXPow3 As Double
        Dim dblXPow2 As Double
        Dim dblYPow3 As Double
        Dim dblYPow2 As Double
        Dim dblXCube As Double
        Dim dblXSquare As Double
        ' The width-plus-height measure that the price polynomial is evaluated in; each branch
        ' below chooses how it is derived.
        Dim dblXVal As Single = 0
        Dim dblZCube As Double
        Dim dblZSquare As Double
        Dim dblZVal As Single = 0
        Dim dblZXVal As Single = 0
        Dim dblWCube As Single = 0
        Dim dblWSquare As Single = 0
        Dim dblWVal As Single = 0
        Dim dblWZVal As Single = 0
        Dim dblWXVal As Single = 0
        Dim dblWXVal1 As Single = 0
        Dim dblWXVal2 As Single = 0
        Dim dblWXVal3 As Single = 0
        Dim dblWXVal4 As Single = 0
        Dim dblWXVal5 As Single = 0
        Dim dblWXVal6 As Single = 0
        Dim dblWXVal7 As Single = 0
        ' Coefficients of the cubic, squared and linear terms, read from the UIcharge1 to
        ' UIcharge3 pricing attributes.
        Dim dblUICharge1 As Single = 0
        Dim dblUICharge2 As Single = 0
        Dim dblUICharge3 As Single = 0

        ' Constant term of the polynomial, read from the Adjustment attribute.
        Dim dblAdditional As Single = 0

        Dim dblHardware As Single = 0
        Dim dblTotalPriceByAreaTier As Single = 0
        Dim dblMostPopularList As Single = 0
        Dim dblJambliner As Single = 0
        Dim dblLookupQty As Single = 0
        Dim dblXMult As Single = 0
        Dim dblVistaLuxeHardware As Single = 0
        Dim dblSashKit As Single = 0
        Dim dblDHStudioSashKit As Single = 0
        Dim dblMullPrice As Single = 0

        Dim strDesc As String = ""
        Dim strItemValue As String = ""
        ' Declared Object, so the numeric comparisons made against it in the sash banding rely on
        ' late binding.
        Dim strColumn As Object
        Dim strSeriesName As String = ""
        Dim strSeriesID As String = ""
        Dim strFrameType As String = ""
        Dim strModel As String = ""
        Dim strNominalSize As String = ""
        Dim strFilm As String = ""
        Dim strScreen As String = ""
        Dim strHinging As String = ""
        Dim strUnitDesc As String = ""
        Dim strMostPopular As String = ""
        Dim strJambliner As String = ""
        Dim strClass5Balance As String = ""
        Dim strPriceAtList As String = ""
        Dim strClass5PriceOverride As String = ""
        Dim strPriceAtListOverride As String = ""
        Dim strPriceLevelBaseHeight As String = ""
        Dim strPriceLevelBaseWidth As String = ""
        Dim strPriceLevelUpToMax As String = ""
        Dim strPriceLevelHeight As String = ""
        Dim strPriceLevelWidth As String = ""
        Dim strSeries As String = ""
        ' The lookup key that picks the pricing row; it is built piece by piece as the
        ' "prefix::band" text used by the lookups.
        Dim strSeriesCollection As String = ""
        Dim strAngleOfDeflection As String
        Dim dblSU_AddlWidth As Single
        Dim dblSU_AddlHeight As Single
        Dim dblSU_GlassHt As Single


        'Hardware Addition
        Dim dblWOver As Single
        Dim dblJambHardwareCharge As Single = 0
        Dim dblSH_HWArea As Single = 0
        ' Receives the status reported by LookupPricingDim.
        Dim eReturnCode As WeltaRia.Data.PricingReturnCodes

        'Accessories=
        Dim dblAccessPrice As Single = 0

        'Develop Find
        Dim iRowCt As Short
        Dim iColCt As Short

        Dim bIsDoubleSlidingDHBSlider As Boolean

        Dim sTBUIControl As String = ""
        Dim strStnReverse As String
        Dim sSliderType As String = ""
        Dim dblSUFrameHt As Single
        Dim dblBF_FramePrice As Single

        Dim sMullPricing As String = ""
        Dim sMullPrice As String = ""
        ''Collection Variables
        Dim strCSPLvr As String = ""
        Dim strTPL As String = ""
        Dim strCladBuildOut As String = ""

        ' Starts at the glass sub-unit and is moved up to the top-level window before any lookup
        ' uses it.
        Dim oSU As Window
        Dim oSU_List As WindowList
        oSU = oGlassSU

        Dim oHorizMull As WindowList


        ' The root window owns the library object, the questions and LookupPricingAttr, so the
        ' climb must finish before the price book is read.
        While oSU.ParentWindow IsNot Nothing
            oSU = oSU.ParentWindow
        End While

        iPriceBookID = GetPriceBookID(oSU.LibraryObject)

        oSU_List = New WindowList
        ' Gathers the root's sub-units whose name contains Glass.
        For Each oChild As Window In oSU.SubUnits
            If (oChild.SubUnitName.Contains("Glass")) Then
                oSU_List.Add(oChild)
            End If
        Next

        ' Mullion sub-units of the glass sub-unit: the first gives the sash width and height, the
        ' second gives the glass height used for cottage and combination units.
        oHorizMull = oGlassSU.SubUnits.GetByType(SubUnitTypes.Mullion)

        'Assign Dimensions
        dblSU_Width = 0
        dblSU_Height = 0
        dblSU_AddlHeight = 0
        dblSU_GlassHt = 0
        ' With no mullion both dimensions stay 0, which drives every width band below to its
        ' smallest value.
        If oHorizMull.Count > 0 Then
            dblSU_Width = oHorizMull(0).Width
            dblSU_Height = oHorizMull(0).Height
        End If
        ' With only one mullion the glass height stays 0, so a cottage split can never pass the 24
        ' over 36 check below.
        If oHorizMull.Count > 1 Then
            dblSU_GlassHt = oHorizMull(1).Height
        End If

        ' The series name becomes the first argument of every pricing lookup.
        strSeriesName = oGlassSU.SeriesName
        strSeriesID = oGlassSU.SeriesID
        ' Hung, studio and transom checks run against the root window, while the bay, slider, sash
        ' and sliding checks below run against the glass sub-unit.
        bIsDoubleHung = CSSharedFunctions.CC_IsDoubleHung(oSU)
        bIsSingleHung = CSSharedFunctions.CC_IsSingleHung(oSU)
        bIsDHStudio = CSSharedFunctions.CC_IsDoubleSingleHungStudio(oSU)
        bIsDHTransom = CSSharedFunctions.CC_IsDoubleSingleHungTransom(oSU)

        bIsDoubleSlider = CSSharedFunctions.CC_IsDoubleSlider(oGlassSU)
        bIsTripleSlider = CSSharedFunctions.CC_IsTripleSlider(oGlassSU)

        bIsPocketWindow = CSSharedFunctions.CC_IsPocketWindow(oGlassSU)

        bIsDoubleHungBay = CSSharedFunctions.CC_IsDoubleHungBay(oGlassSU)
        bIsSingleHungBay = CSSharedFunctions.CC_IsSingleHungBay(oGlassSU)
        bIsSashKit = CSSharedFunctions.CC_IsSashKit(oGlassSU)

        bIsStandardSizeBay = CSSharedFunctions.CC_IsStandardSizeBay(oGlassSU)

        bIsPictureOfDHBay = CSSharedFunctions.CC_IsPictureOfDHBay(oGlassSU)
        bIsDHStudioSameSizeAsDH = CSSharedFunctions.CC_IsDHStudioSameSizeAsDH(oGlassSU)

        bIsPictureOfSHBay = CSSharedFunctions.CC_IsPictureOfSHBay(oGlassSU)

        bIsCustomHeightUnit = CSSharedFunctions.CC_IsCustomHeightUnit(oGlassSU)
        bIsRemodSize = CSSharedFunctions.CC_IsRemodSize(oGlassSU)
        bIsFieldService = CSSharedFunctions.CC_IsFieldService(oGlassSU)
        bIsLooseFrame = CSSharedFunctions.CC_IsLooseFrame(oGlassSU)
        bIsLooseSash = CSSharedFunctions.CC_IsLooseSash(oGlassSU)
        ' The CC_IsSUAll result kept in the oddly named flag, consulted only by the jambliner
        ' hardware step.
        bHUB3115455_Bugfix = CSSharedFunctions.CC_IsSUAll(oGlassSU)
        bIsSUTop = CSSharedFunctions.CC_IsSUTop(oGlassSU)
        bIsSUBottom = CSSharedFunctions.CC_IsSUBottom(oGlassSU)
        bIsSUCenter = CSSharedFunctions.CC_IsSUCenter(oGlassSU)
        bIsSingleSliding = CSSharedFunctions.CC_IsSingleSliding(oGlassSU)
        bIsDoubleSliding = CSSharedFunctions.CC_IsDoubleSliding(oGlassSU)
        bIsTripleSliding = CSSharedFunctions.CC_IsTripleSliding(oGlassSU)
        bIsQuadSliding = CSSharedFunctions.CC_IsQuadSliding(oGlassSU)
        Dim bIsSUTopOversized As Boolean = False

        ' For one named series, complementary products mark the top sash as oversized.
        If strSeriesName = "VistaLuxe Collection" Then
            If CSSharedFunctions.CC_IsComplementaryProducts(oGlassSU) Then
                bIsSUTopOversized = True
            End If
        End If

        Dim bSUTop68x36VistaLuxe As Boolean = False
        ' Custom size adds a special-size surcharge to sliding units at the end.
        bIsCustomSizeUnit = CSSharedFunctions.CC_IsCustomSizeUnit(oGlassSU)
        ' Question answers are read from the root window; nominal size is the only one fetched
        ' with the third argument False.
        strFrameType = CSSharedFunctions.GetQuestionCurrentBackEndValue(oSU, "Unit", "Frame Type", True, "")
        strScreen = CSSharedFunctions.GetQuestionCurrentBackEndValue(oSU, "Hardware-Accessories", "Screen", True, "")
        strModel = CSSharedFunctions.GetQuestionCurrentBackEndValue(oSU, "Unit", "Model", True, "")
        strNominalSize = CSSharedFunctions.GetQuestionCurrentBackEndValue(oSU, "Unit", "Nominal Size", False, "")
        ' Fixed value here, not read from a question.
        strMostPopular = "YES"
        strJambliner = CSSharedFunctions.GetQuestionCurrentBackEndValue(oSU, "Hardware-Accessories", "Jambliner", True, "")
        strClass5Balance = CSSharedFunctions.GetQuestionCurrentBackEndValue(oSU, "Hardware-Accessories", "Class 5 Balance", True, "")

        ' A hinging answer of SAAS selects the OXXO quad sliding keys, and any other answer
        ' selects XOOX.
        strHinging = CSSharedFunctions.GetQuestionCurrentBackEndValue(oSU, "Unit", "Hinging", True, "")


        strCSPLvr = ""
        strSeries = ""
        strSeriesCollection = ""
        strItemValue = ""


        ' A loose-sash pocket window is treated as double hung so it follows the loose-sash
        ' pricing paths below.
        If bIsPocketWindow And bIsLooseSash Then
            bIsDoubleHung = True
        End If
        bIsDoubleSlidingDHBSlider = False

        dblWOver = 0

        While oSU.ParentWindow IsNot Nothing
            oSU = oSU.ParentWindow
        End While

        ' Reads the Number Wide layout question only when the parent window set and the question
        ' both exist; otherwise the value stays 0.
        If oGlassSU.ParentWindowset IsNot Nothing Then
            If oGlassSU.ParentWindowset.LayoutQuestions.Item("Number Wide") IsNot Nothing Then
                dblSUFrameHt = oGlassSU.ParentWindowset.LayoutQuestions.Item("Number Wide").CurrentFloatValue()
            End If
        End If

        strAngleOfDeflection = ""

        bIsDoubleHungBSlider = False
        bIsCombinationProducts = False
        bIsStnSH = False
        bIsSHStudio = False
        bIsSlider = False

        strStnReverse = ""
        ' Only hung, bay and sash-kit units look at the Sash Split dimension, and a missing
        ' dimension leaves every combination flag False.
        If (bIsDoubleHung Or bIsSingleHung Or bIsDoubleHungBay Or bIsSingleHungBay Or bIsSashKit) Then
            If oGlassSU.Dimensions.Item("Sash Split") IsNot Nothing Then
                strStnReverse = oGlassSU.Dimensions.Item("Sash Split").CurrentAnswer.ToString()

                ' The split text prefix picks the combination type: Cottage sets the cottage flag,
                ' Reverse the single-hung studio flag and Custom the slider flag; any other text
                ' sets none.
                If strStnReverse.StartsWith("Cottage") Then
                    bIsStnSH = True
                ElseIf strStnReverse.StartsWith("Reverse") Then
                    bIsSHStudio = True
                ElseIf strStnReverse.StartsWith("Custom") Then
                    bIsSlider = True
                    ' A custom split compares the first two sub-units, so at least two must exist;
                    ' a taller first sash marks the unit as a double-hung-over-slider.
                    If oGlassSU.SubUnits(0).Height > oGlassSU.SubUnits(1).Height Then
                        bIsDoubleHungBSlider = True
                    End If
                End If
                ' Any of the three split types makes the unit a combination product, which changes
                ' the sash height banding and formulas below.
                If bIsStnSH Or bIsSHStudio Or bIsSlider Then
                    bIsCombinationProducts = True
                End If

            End If

        End If
        ' Bays read the deflection angle from the parent window set, which must exist and carry
        ' that dimension.
        If (bIsDoubleHungBay Or bIsSingleHungBay) Then

            strAngleOfDeflection = oGlassSU.ParentWindowset.Dimensions.Item("Angle Of Deflection").CurrentAnswer().ToString()
        End If


        ' A cottage split is honoured only for an exact 24 inch sash over 36 inch glass; any other
        ' size drops the cottage flag so the unit is priced as a standard hung unit.
        If bIsStnSH = True Then
            If dblSU_Height = 24 And dblSU_GlassHt = 36 Then
            Else
                bIsStnSH = False
            End If
        End If

        ''Custom Width
        Dim dblNextLargestBSWidth As Object = CSSharedFunctions.CustomValue("GetNextLargestBSWidth", Nothing, oSU)
        'Next Largest Height
        Dim dblNextLargestBSHeight As Object = CSSharedFunctions.CustomValue("GetNextLargestBSHeight", Nothing, oSU)

        ' Default measure is the next larger standard width plus height from custom values, summed
        ' late-bound as Objects, e.g. 36 and 60 give 96.
        dblXVal = dblNextLargestBSWidth + dblNextLargestBSHeight

        ' Sliding units use the actual glass sub-unit size instead of the next standard size.
        If bIsSingleSliding Or bIsDoubleSliding Or bIsTripleSliding Or bIsQuadSliding Then
            dblXVal = oGlassSU.Width + oGlassSU.Height
        End If

        ' Kept apart from strSeriesName because the lookups read strSeries.
        strSeries = strSeriesName
        ' And binds tighter than Or, so the picture-bay exclusions only limit the bay case; plain
        ' double or single hung units pass whenever they are not cottage, sash kit or loose sash.
        If (bIsDoubleHung = True Or bIsSingleHung = True Or (bIsDoubleHungBay = True Or bIsSingleHungBay = True) And bIsPictureOfDHBay = False And bIsPictureOfSHBay = False) And bIsStnSH = False And bIsSashKit <> True And bIsLooseSash <> True Then
            dblXVal = dblNextLargestBSWidth + dblNextLargestBSHeight

            ' Every model except the XL model, and except the oversized base model of one named
            ' series, is keyed as model plus a width band.
            If strModel <> "XL Sterling" And Not (strSeriesName = "Ultra Series" And strNominalSize = "Oversized" And strModel = "Sterling") Then
                strSeriesCollection = strModel + "::"

                ' Width is rounded up to the next 4 inch band with upper bounds from 16 to 36, and
                ' anything wider falls into 40; e.g. width 30 gives band 32.
                If dblSU_Width <= 16 Then
                    strSeriesCollection = strSeriesCollection + "16"
                ElseIf dblSU_Width <= 20 Then
                    strSeriesCollection = strSeriesCollection + "20"
                ElseIf dblSU_Width <= 24 Then
                    strSeriesCollection = strSeriesCollection + "24"
                ElseIf dblSU_Width <= 28 Then
                    strSeriesCollection = strSeriesCollection + "28"
                ElseIf dblSU_Width <= 32 Then
                    strSeriesCollection = strSeriesCollection + "32"
                ElseIf dblSU_Width <= 36 Then
                    strSeriesCollection = strSeriesCollection + "36"
                Else
                    strSeriesCollection = strSeriesCollection + "40"
                End If

            ElseIf strNominalSize = "Oversized" Then 'For Ultra Series
                ' The oversized base model of that series shares the XL key, which later selects
                ' the quadratic formula.
                strSeriesCollection = "XL Sterling"
            Else
                ' The XL model when not oversized is priced on the base-model key with the same
                ' width bands.
                strSeriesCollection = "Sterling::"
                If dblSU_Width <= 16 Then
                    strSeriesCollection = strSeriesCollection + "16"
                ElseIf dblSU_Width <= 20 Then
                    strSeriesCollection = strSeriesCollection + "20"
                ElseIf dblSU_Width <= 24 Then
                    strSeriesCollection = strSeriesCollection + "24"
                ElseIf dblSU_Width <= 28 Then
                    strSeriesCollection = strSeriesCollection + "28"
                ElseIf dblSU_Width <= 32 Then
                    strSeriesCollection = strSeriesCollection + "32"
                ElseIf dblSU_Width <= 36 Then
                    strSeriesCollection = strSeriesCollection + "36"
                Else
                    strSeriesCollection = strSeriesCollection + "40"
                End If
            End If

        ElseIf strModel = "XL Sterling" And strNominalSize <> "Oversized" Then
            ' Reached for XL units that failed the hung test above, such as sash kits or loose
            ' sashes, and keys them the same way.
            strSeriesCollection = "Sterling::"
            If dblSU_Width <= 16 Then
                strSeriesCollection = strSeriesCollection + "16"
            ElseIf dblSU_Width <= 20 Then
                strSeriesCollection = strSeriesCollection + "20"
            ElseIf dblSU_Width <= 24 Then
                strSeriesCollection = strSeriesCollection + "24"
            ElseIf dblSU_Width <= 28 Then
                strSeriesCollection = strSeriesCollection + "28"
            ElseIf dblSU_Width <= 32 Then
                strSeriesCollection = strSeriesCollection + "32"
            ElseIf dblSU_Width <= 36 Then
                strSeriesCollection = strSeriesCollection + "36"
            Else
                strSeriesCollection = strSeriesCollection + "40"
            End If

        ElseIf strModel = "XL Sterling" And strNominalSize = "Oversized" Then 'For Ultra Series
            ' Oversized XL units use the single XL key with no width band.
            strSeriesCollection = "XL Sterling"

        ElseIf strModel = "Sterling" And strNominalSize = "Oversized" Then 'For Ultra Series
            ' The oversized base model is priced on the XL key as well.
            strSeriesCollection = "XL Sterling"

        ElseIf (bIsDoubleHung Or bIsSingleHung Or bIsDoubleHungBay Or bIsSingleHungBay) And bIsStnSH And (Not bIsSashKit And Not bIsLooseSash) Then
            ' Cottage units are keyed by model alone, with no size band.
            dblXVal = dblNextLargestBSWidth + dblNextLargestBSHeight
            strSeriesCollection = "Cottage::" + strModel

            'Bay Standard Type Single & Double
        ElseIf (bIsDoubleHungBay Or bIsSingleHungBay) And bIsStandardSizeBay = True And bIsPictureOfDHBay = False And bIsPictureOfSHBay = False Then
            ' Standard-size bays use their actual width plus height rather than the next standard
            ' size.
            dblXVal = oGlassSU.Width + oGlassSU.Height

            'Double Slider
        ElseIf bIsDoubleSlider = True Or bIsLooseSash = True And bIsTripleSlider = True And bIsSUCenter <> True Then
            ' Reached for a double slider, or (by And precedence) for a loose-sash triple slider
            ' that is not the center sash.
            dblXVal = dblNextLargestBSWidth + dblNextLargestBSHeight

            'triple slider
            If bIsLooseSash And bIsTripleSlider Then
                ' The outer sash of a loose-sash triple slider is measured as twice the sash width
                ' plus 6.5, e.g. 20 gives 46.5, then added to the next standard height.
                dblNextLargestBSWidth = dblSU_Width * 2 + 6.5
                dblXVal = dblNextLargestBSWidth + dblNextLargestBSHeight
            End If

            strSeriesCollection = "Slider"

            ' Remodel sizes switch to the remod slider key, but a loose-sash single unit that is
            ' not a double slider or center sash keeps the plain Slider key without a band.
            If bIsRemodSize Then
                If bIsLooseSash = False Or bIsDoubleSlider = True And bIsRemodSize = True And bIsLooseSash = True Then
                    strSeriesCollection = "Remod Slider::"
                End If
                If bIsSUCenter Then
                    strSeriesCollection = "Remod Slider::"
                End If
                If bIsTripleSlider = False Then
                    ' The remod measure trims the actual size: width plus 0.5 minus 5 plus height
                    ' plus 0.5 minus 0.5625, so 36 by 48 gives 31.5 + 47.9375 = 79.4375.
                    dblXVal = oGlassSU.Width + 0.5 - 5 + (oGlassSU.Height + 0.5 - 0.5625)
                End If
                If strSeriesCollection = "Remod Slider::" Then
                    ' Remod keys band by glass height: up to 36, up to 48, and everything taller
                    ' as 60.
                    If oGlassSU.Height <= 36 Then
                        strSeriesCollection = strSeriesCollection + "36"
                    ElseIf oGlassSU.Height <= 48 Then
                        strSeriesCollection = strSeriesCollection + "48"
                    Else
                        strSeriesCollection = strSeriesCollection + "60"
                    End If
                End If
            End If

        ElseIf bIsTripleSlider = True And Not (bIsLooseSash = True And bIsSUCenter = False) Then
            ' Triple sliders, except loose outer sashes, which were handled above.
            dblXVal = dblNextLargestBSWidth + dblNextLargestBSHeight

            strSeriesCollection = "Triple Slider::"
            ' Only widths up to 16.001 get the 16 band; wider units keep the bare prefix unless
            ' the nominal size sets a key below.
            If dblSU_Width <= 16.001 Then
                strSeriesCollection = strSeriesCollection + "16"

            End If

            ' Nominal-size checks run in order and later matches win, so a 24/48 size overrides an
            ' earlier match.
            If strNominalSize.Contains("20/40") Then
                strSeriesCollection = "Triple Slider::2040"
            ElseIf strNominalSize.Contains("20/48") Then
                strSeriesCollection = "Triple Slider::2048"
            End If

            If strNominalSize.Contains("24/48") Then
                strSeriesCollection = "Triple Slider::24"
            End If
            ' A remodel size replaces any triple-slider key with a remod key banded by height,
            ' using the same trimmed measure as the double slider.
            If bIsRemodSize Then
                strSeriesCollection = "Remod Slider"
                If bIsRemodSize Then
                    strSeriesCollection = "Remod Slider::"
                    dblXVal = oGlassSU.Width + 0.5 - 5 + (oGlassSU.Height + 0.5 - 0.5625)

                    If oGlassSU.Height <= 36 Then
                        strSeriesCollection = strSeriesCollection + "36"
                    ElseIf oGlassSU.Height <= 48 Then
                        strSeriesCollection = strSeriesCollection + "48"
                    Else
                        strSeriesCollection = strSeriesCollection + "60"
                    End If

                End If
            End If

        End If


        ' This second chain runs after the first and overrides its key and measure for transom,
        ' studio, sash and sliding units.
        If bIsDHTransom Then

            dblXVal = dblNextLargestBSWidth + dblNextLargestBSHeight

            strSeriesCollection = "Transom"

        ElseIf bIsDHStudio Or (bIsDoubleHungBay And bIsPictureOfDHBay = True) Or (bIsSingleHungBay And bIsPictureOfSHBay = True) Then
            ' Studios and the picture sash of a bay share the Studio key.
            dblXVal = dblNextLargestBSWidth + dblNextLargestBSHeight

            strSeriesCollection = "Studio"

            ' A studio matching the double-hung size outside the excluded series is keyed by its
            ' width less 5.5, e.g. 35.5 gives 30 and band 32, and measured from CalculateNextWidth
            ' and CalculateNextHeight.
            If bIsDHStudioSameSizeAsDH = True And strSeriesName <> "Classic Series" Then
                strSeriesCollection = "Traditional" + "::"
                Dim dblStudioWidth As Object = oGlassSU.Width - 5.5
                dblXVal = oGlassSU.Width + oGlassSU.Height
                Dim dblCalculateNextWidthDHStudio As Object = CSSharedFunctions.CustomValue("CalculateNextWidth", Nothing, oSU)
                Dim dblCalculateNextHeightDHStudio As Object = CSSharedFunctions.CustomValue("CalculateNextHeight", Nothing, oSU)

                dblXVal = dblCalculateNextWidthDHStudio + dblCalculateNextHeightDHStudio
                If dblStudioWidth <= 16 Then
                    strSeriesCollection = strSeriesCollection + "16"
                ElseIf dblStudioWidth <= 20 Then
                    strSeriesCollection = strSeriesCollection + "20"
                ElseIf dblStudioWidth <= 24 Then
                    strSeriesCollection = strSeriesCollection + "24"
                ElseIf dblStudioWidth <= 28 Then
                    strSeriesCollection = strSeriesCollection + "28"
                ElseIf dblStudioWidth <= 32 Then
                    strSeriesCollection = strSeriesCollection + "32"
                ElseIf dblStudioWidth <= 36 Then
                    strSeriesCollection = strSeriesCollection + "36"
                Else
                    strSeriesCollection = strSeriesCollection + "40"
                End If
            End If

        ElseIf Not (strModel = "XL Sterling") And (bIsSashKit Or ((bIsDoubleHung Or bIsSingleHung) And bIsLooseSash)) And (Not (bIsCombinationProducts) Or (bIsCombinationProducts And Not (bIsStnSH))) Then
            ' Sash measure is width + 4 + twice the height + 6, e.g. 28 by 30 gives 98;
            ' combination units use sash plus glass height instead of twice the sash height.
            If bIsCombinationProducts = False Then
                dblXVal = dblSU_Width + 4 + (dblSU_Height * 2 + 6)
            ElseIf bIsCombinationProducts Then
                dblXVal = dblSU_Width + 4 + (dblSU_Height + dblSU_GlassHt + 6)
            End If
            strSeriesCollection = "Sash"

            ' Only the Traditional model gets its own sash prefix; every other model shares one
            ' prefix.
            If strModel = "Traditional" Then
                strSeriesCollection = "Sash Traditional::"
            Else
                strSeriesCollection = "Sash Sterling::"
            End If

            ' Banding height: combination units average both heights, e.g. (24 + 36) / 2 = 30.
            strColumn = dblSU_Height
            If bIsCombinationProducts = True Then
                strColumn = (dblSU_Height + dblSU_GlassHt) / 2
            End If
            ' A loose top sash is banded and measured by its own height and a loose bottom sash by
            ' the glass height, replacing the averaged value.
            If bIsLooseSash = True Then
                If bIsSUTop = True Then
                    strColumn = dblSU_Height
                    dblXVal = dblSU_Width + 4 + (dblSU_Height * 2 + 6)
                    If bIsCombinationProducts = True Then
                        bSUTop68x36VistaLuxe = True
                    End If
                ElseIf bIsSUBottom = True Then
                    strColumn = dblSU_GlassHt
                    dblXVal = dblSU_Width + 4 + (dblSU_GlassHt * 2 + 6)
                    If bIsCombinationProducts = True Then
                        bSUTop68x36VistaLuxe = True
                    End If
                End If
            End If
            ' Outside the excluded series, width bands apply only below a height of 40; exactly 40
            ' gives Height40 and anything taller Height42, e.g. width 30 at height 40 gives
            ' Height40.
            If strSeriesName <> "Classic Series" Then
                If dblSU_Width <= 24 And strColumn < 40 Then
                    strSeriesCollection = strSeriesCollection + "Width24"
                ElseIf dblSU_Width <= 32 And strColumn < 40 Then
                    strSeriesCollection = strSeriesCollection + "Width32"
                ElseIf dblSU_Width <= 36 And strColumn < 40 Then
                    strSeriesCollection = strSeriesCollection + "Width36"
                ElseIf dblSU_Width <= 40 And strColumn < 40 Then 'changed for decimals
                    strSeriesCollection = strSeriesCollection + "Width40"
                ElseIf strColumn <= 40 Then
                    strSeriesCollection = strSeriesCollection + "Height40"
                Else
                    strSeriesCollection = strSeriesCollection + "Height42"
                End If

            Else
                ' The excluded series bands by width only, and a width over 40 leaves the key as
                ' the bare prefix.
                If strSeriesName = "Classic Series" Then
                    If dblSU_Width <= 24 Then
                        strSeriesCollection = strSeriesCollection + "Width24"
                    ElseIf dblSU_Width <= 32 Then
                        strSeriesCollection = strSeriesCollection + "Width32"
                    ElseIf dblSU_Width <= 36 Then
                        strSeriesCollection = strSeriesCollection + "Width36"
                    ElseIf dblSU_Width <= 40 Then
                        strSeriesCollection = strSeriesCollection + "Width40"
                    End If
                End If
            End If

        ElseIf (bIsSashKit Or (bIsDoubleHung Or bIsSingleHung Or bIsDoubleHungBay Or bIsSingleHungBay) And bIsLooseSash) And (bIsCombinationProducts And bIsStnSH) Then
            ' Cottage sash units are keyed by model; the measure set here is replaced on the next
            ' step by the sash formula using both heights.
            dblXVal = oGlassSU.Width + oGlassSU.Height
            strSeriesCollection = "Cottage Sash::" + strModel

            dblXVal = dblSU_Width + 4 + (dblSU_GlassHt + dblSU_Height + 6)

        ElseIf bIsSingleSliding = True Or bIsDoubleSliding = True Or bIsTripleSliding = True Or bIsQuadSliding = True Then
            ' Each sliding type bands its glass height with upper bounds 24, 36, 42, 48, 54, 60
            ' and 66, and anything taller falls into 72.
            If bIsSingleSliding = True Then
                If oGlassSU.Height <= 24 Then
                    strSeriesCollection = "SingleSliding24"
                ElseIf oGlassSU.Height <= 36 Then
                    strSeriesCollection = "SingleSliding36"
                ElseIf oGlassSU.Height <= 42 Then
                    strSeriesCollection = "SingleSliding42"
                ElseIf oGlassSU.Height <= 48 Then
                    strSeriesCollection = "SingleSliding48"
                ElseIf oGlassSU.Height <= 54 Then
                    strSeriesCollection = "SingleSliding54"
                ElseIf oGlassSU.Height <= 60 Then
                    strSeriesCollection = "SingleSliding60"
                ElseIf oGlassSU.Height <= 66 Then
                    strSeriesCollection = "SingleSliding66"
                Else
                    strSeriesCollection = "SingleSliding72"
                End If
            ElseIf bIsDoubleSliding = True Then

                If oGlassSU.Height <= 24 Then
                    strSeriesCollection = "DoubleSliding24"
                ElseIf oGlassSU.Height <= 36 Then
                    strSeriesCollection = "DoubleSliding36"
                ElseIf oGlassSU.Height <= 42 Then
                    strSeriesCollection = "DoubleSliding42"
                ElseIf oGlassSU.Height <= 48 Then
                    strSeriesCollection = "DoubleSliding48"
                ElseIf oGlassSU.Height <= 54 Then
                    strSeriesCollection = "DoubleSliding54"
                ElseIf oGlassSU.Height <= 60 Then
                    strSeriesCollection = "DoubleSliding60"
                ElseIf oGlassSU.Height <= 66 Then
                    strSeriesCollection = "DoubleSliding66"
                Else
                    strSeriesCollection = "DoubleSliding72"
                End If

            ElseIf bIsTripleSliding = True Then
                If oGlassSU.Height <= 24 Then
                    strSeriesCollection = "TripleSliding24"
                ElseIf oGlassSU.Height <= 36 Then
                    strSeriesCollection = "TripleSliding36"
                ElseIf oGlassSU.Height <= 42 Then
                    strSeriesCollection = "TripleSliding42"
                ElseIf oGlassSU.Height <= 48 Then
                    strSeriesCollection = "TripleSliding48"
                ElseIf oGlassSU.Height <= 54 Then
                    strSeriesCollection = "TripleSliding54"
                ElseIf oGlassSU.Height <= 60 Then
                    strSeriesCollection = "TripleSliding60"
                ElseIf oGlassSU.Height <= 66 Then
                    strSeriesCollection = "TripleSliding66"
                Else
                    strSeriesCollection = "TripleSliding72"
                End If
            ElseIf bIsQuadSliding = True Then
                ' Quad sliders choose the OXXO or XOOX key family from the hinging answer.
                If strHinging = "SAAS" Then
                    If oGlassSU.Height <= 24 Then
                        strSeriesCollection = "QuadSlidingOXXO24"
                    ElseIf oGlassSU.Height <= 36 Then
                        strSeriesCollection = "QuadSlidingOXXO36"
                    ElseIf oGlassSU.Height <= 42 Then
                        strSeriesCollection = "QuadSlidingOXXO42"
                    ElseIf oGlassSU.Height <= 48 Then
                        strSeriesCollection = "QuadSlidingOXXO48"
                    ElseIf oGlassSU.Height <= 54 Then
                        strSeriesCollection = "QuadSlidingOXXO54"
                    ElseIf oGlassSU.Height <= 60 Then
                        strSeriesCollection = "QuadSlidingOXXO60"
                    ElseIf oGlassSU.Height <= 66 Then
                        strSeriesCollection = "QuadSlidingOXXO66"
                    Else
                        strSeriesCollection = "QuadSlidingOXXO72"
                    End If
                Else
                    If oGlassSU.Height <= 24 Then
                        strSeriesCollection = "QuadSlidingXOOX24"
                    ElseIf oGlassSU.Height <= 36 Then
                        strSeriesCollection = "QuadSlidingXOOX36"
                    ElseIf oGlassSU.Height <= 42 Then
                        strSeriesCollection = "QuadSlidingXOOX42"
                    ElseIf oGlassSU.Height <= 48 Then
                        strSeriesCollection = "QuadSlidingXOOX48"
                    ElseIf oGlassSU.Height <= 54 Then
                        strSeriesCollection = "QuadSlidingXOOX54"
                    ElseIf oGlassSU.Height <= 60 Then
                        strSeriesCollection = "QuadSlidingXOOX60"
                    ElseIf oGlassSU.Height <= 66 Then
                        strSeriesCollection = "QuadSlidingXOOX66"
                    Else
                        strSeriesCollection = "QuadSlidingXOOX72"
                    End If
                End If
            End If
        End If

        strItemValue = "-"
        'Price Formula
        strItemValue = "UIcharge1"
        ' All four attributes share the series, the key built above and the fixed table argument;
        ' a key left empty by the chains above is still looked up as is.
        dblUICharge1 = oSU.LookupPricingAttr(strSeries, "624", strSeriesCollection, strItemValue, iPriceBookID)

        strItemValue = "UIcharge2"
        dblUICharge2 = oSU.LookupPricingAttr(strSeries, "624", strSeriesCollection, strItemValue, iPriceBookID)

        strItemValue = "UIcharge3"
        dblUICharge3 = oSU.LookupPricingAttr(strSeries, "624", strSeriesCollection, strItemValue, iPriceBookID)

        strItemValue = "Adjustment"
        dblAdditional = oSU.LookupPricingAttr(strSeries, "624", strSeriesCollection, strItemValue, iPriceBookID)

        dblZ_Factor = 2.71828
        ' Cube and square are taken with the Double power operator on the chosen measure.
        dblX_Pts = dblXVal
        dblXPow3 = 3
        dblXPow2 = 2
        dblXCube = dblX_Pts ^ dblXPow3
        dblXSquare = dblX_Pts ^ dblXPow2

        dblY_Pts = dblZVal
        dblYPow3 = 3
        dblYPow2 = 2
        dblZCube = dblY_Pts ^ dblYPow3
        dblZSquare = dblY_Pts ^ dblYPow2

        ' And binds tighter than Or, so this covers sash kits and loose-sash double or single hung
        ' units.
        If bIsSashKit Or (bIsDoubleHung Or bIsSingleHung) And bIsLooseSash Then
            If strModel <> "XL Sterling" Then
                Dim dblSashCharge As Single
                dblSashCharge = 0
                ' Cubic formula: for a measure of 98 it gives c1 × 941192 + c2 × 9604 + c3 × 98 +
                ' adjustment.
                dblTotalPriceByFormula = (dblUICharge1 * dblXCube) + (dblUICharge2 * dblXSquare) + (dblUICharge3 * dblXVal) + dblAdditional

            ElseIf strModel = "XL Sterling" Then
                Dim dblClassDeduct As Single
                ' The oversized XL model uses a quadratic with the linear term subtracted, and
                ' deducts the Class 5 row when the balance answer is No, looked up under the
                ' current key.
                If strNominalSize = "Oversized" Then
                    dblTotalPriceByFormula = (dblUICharge1 * dblXSquare) - (dblUICharge2 * dblXVal) + dblAdditional
                    If strClass5Balance = "No" Then
                        dblClassDeduct = 0
                        strItemValue = "Class 5 Deduct"
                        dblClassDeduct = oSU.LookupPricingAttr(strSeries, "624", strSeriesCollection, strItemValue, iPriceBookID)
                        dblTotalPriceByFormula = dblTotalPriceByFormula - dblClassDeduct
                    End If
                Else
                    ' A non-oversized XL unit normally holds a base-model key here, which selects
                    ' the cubic formula.
                    If strSeriesCollection = "XL Sterling" Then
                        dblTotalPriceByFormula = (dblUICharge1 * dblXSquare) - (dblUICharge2 * dblXVal) + dblAdditional
                    Else
                        dblTotalPriceByFormula = (dblUICharge1 * dblXCube) + (dblUICharge2 * dblXSquare) + (dblUICharge3 * dblXVal) + dblAdditional
                    End If

                    ' Resets the key to "-" so the Class 5 and XL rows come from the generic row
                    ' and are added; later steps see that key.
                    If strModel = "XL Sterling" Then
                        Dim dblClassuDeduct As Single
                        dblClassuDeduct = 0
                        strSeriesCollection = "-"
                        strItemValue = "Class 5 Deduct"
                        dblClassuDeduct = oSU.LookupPricingAttr(strSeries, "624", strSeriesCollection, strItemValue, iPriceBookID)
                        dblTotalPriceByFormula = dblTotalPriceByFormula + dblClassuDeduct
                    End If
                    If strModel = "XL Sterling" Then
                        Dim dblxuCharge As Single
                        dblxuCharge = 0
                        strSeriesCollection = "-"
                        strItemValue = "XL"
                        dblxuCharge = oSU.LookupPricingAttr(strSeries, "624", strSeriesCollection, strItemValue, iPriceBookID)
                        dblTotalPriceByFormula = dblTotalPriceByFormula + dblxuCharge
                    End If

                End If

            End If
        End If

        ' Standard pricing for every unit that is neither sliding nor sash kit nor loose sash.
        If Not (bIsSingleSliding = True Or bIsDoubleSliding = True Or bIsTripleSliding = True Or bIsQuadSliding = True) And Not (bIsSashKit Or (bIsDoubleHung Or bIsSingleHung) And bIsLooseSash) Then
            ' When neither model nor key is XL, the cubic applies to any non-oversized unit and to
            ' an oversized one only in the named series; other oversized units keep a total of 0
            ' at this step.
            If strModel <> "XL Sterling" And strSeriesCollection <> "XL Sterling" Then
                If strNominalSize <> "Oversized" And strSeriesName = "Ultra Series" Then
                    dblTotalPriceByFormula = (dblUICharge1 * dblXCube) + (dblUICharge2 * dblXSquare) + (dblUICharge3 * dblXVal) + dblAdditional
                ElseIf strNominalSize <> "Oversized" Then
                    dblTotalPriceByFormula = (dblUICharge1 * dblXCube) + (dblUICharge2 * dblXSquare) + (dblUICharge3 * dblXVal) + dblAdditional
                ElseIf strNominalSize = "Oversized" And strSeriesName = "Ultra Series" Then
                    dblTotalPriceByFormula = (dblUICharge1 * dblXCube) + (dblUICharge2 * dblXSquare) + (dblUICharge3 * dblXVal) + dblAdditional
                End If
            ElseIf strModel = "XL Sterling" Then
                ' The oversized XL model uses the quadratic and deducts the Class 5 row when the
                ' balance answer is No.
                If strNominalSize = "Oversized" Then

                    dblTotalPriceByFormula = (dblUICharge1 * dblXSquare) - (dblUICharge2 * dblXVal) + dblAdditional

                    If strModel = "XL Sterling" Then

                        If strClass5Balance = "No" Then
                            Dim dbluClassDeduct As Single
                            dbluClassDeduct = 0
                            strItemValue = "Class 5 Deduct"
                            dbluClassDeduct = oSU.LookupPricingAttr(strSeries, "624", strSeriesCollection, strItemValue, iPriceBookID)
                            dblTotalPriceByFormula = dblTotalPriceByFormula - dbluClassDeduct
                        End If
                    End If
                Else
                    ' A non-oversized XL model uses the cubic, then adds the Class 5 and XL rows
                    ' looked up under the generic "-" key.
                    dblTotalPriceByFormula = (dblUICharge1 * dblXCube) + (dblUICharge2 * dblXSquare) + (dblUICharge3 * dblXVal) + dblAdditional
                    If strModel = "XL Sterling" Then
                        Dim dblClasscDeduct As Single, dblxCharge As Single
                        dblClasscDeduct = 0
                        dblxCharge = 0
                        strSeriesCollection = "-"
                        strItemValue = "Class 5 Deduct"
                        dblClasscDeduct = oSU.LookupPricingAttr(strSeries, "624", strSeriesCollection, strItemValue, iPriceBookID)
                        strItemValue = "XL"
                        dblxCharge = oSU.LookupPricingAttr(strSeries, "624", strSeriesCollection, strItemValue, iPriceBookID)
                        dblTotalPriceByFormula = dblTotalPriceByFormula + dblClasscDeduct + dblxCharge
                    End If
                End If
            ElseIf strModel = "Sterling" And strSeriesCollection = "XL Sterling" Then
                ' A base model on the XL key uses the quadratic when oversized and the cubic
                ' otherwise.
                If strNominalSize = "Oversized" Then
                    dblTotalPriceByFormula = (dblUICharge1 * dblXSquare) - (dblUICharge2 * dblXVal) + dblAdditional
                Else
                    dblTotalPriceByFormula = (dblUICharge1 * dblXCube) + (dblUICharge2 * dblXSquare) + (dblUICharge3 * dblXVal) + dblAdditional

                    If strModel = "XL Sterling" Then
                        Dim dblClasssDeduct As Single
                        dblClasssDeduct = 0
                        strSeriesCollection = "-"
                        strItemValue = "Class 5 Deduct"
                        dblClasssDeduct = oSU.LookupPricingAttr(strSeries, "624", strSeriesCollection, strItemValue, iPriceBookID)
                        dblTotalPriceByFormula = dblTotalPriceByFormula + dblClasssDeduct
                    End If
                    ' The key still equals the XL key on this path, so the XL row is added, looked
                    ' up under "-".
                    If strModel = "XL Sterling" Or strSeriesCollection = "XL Sterling" Then
                        Dim dbluChargeZ As Single
                        dbluChargeZ = 0
                        strSeriesCollection = "-"
                        strItemValue = "XL"
                        dbluChargeZ = oSU.LookupPricingAttr(strSeries, "624", strSeriesCollection, strItemValue, iPriceBookID)
                        dblTotalPriceByFormula = dblTotalPriceByFormula + dbluChargeZ
                    End If

                End If
            End If
        End If

        ' Studios and transoms of any model containing XL add a per-measure charge, e.g. 0.5 × 96
        ' = 48.
        If (bIsDHStudio Or bIsDHTransom) = True And strModel.Contains("XL") Then
            Dim dblxChargeDHS As Single
            dblxChargeDHS = 0
            strSeriesCollection = "XL STERLING"
            strItemValue = "XL-DHS-ADD"
            dblxChargeDHS = oSU.LookupPricingAttr(strSeries, "624", strSeriesCollection, strItemValue, iPriceBookID)
            dblxChargeDHS = dblxChargeDHS * dblXVal
            dblTotalPriceByFormula = dblTotalPriceByFormula + dblxChargeDHS
        End If

        ' Beige or White jambliners on sash kits and loose sashes add hardware; field-service
        ' units get it only when the CC_IsSUAll flag is set.
        If bIsSashKit Or (bIsDoubleHung Or bIsSingleHung) And bIsLooseSash Then
            If strJambliner = "Beige" Or strJambliner = "White" Then
                If bIsFieldService = True And bHUB3115455_Bugfix = False Then
                Else

                    ' Sash kits add 2.4375 to the glass height before the dimension lookup, and
                    ' the looked-up amount is doubled before it is added.
                    dblWOver = oGlassSU.Height
                    If bIsSashKit Then
                        dblWOver = dblWOver + 2.4375
                    End If
                    strDesc = "-"
                    dblSH_HWArea = DataAccess.LookupPricingDim(strDesc, "37", 0, dblWOver, eReturnCode, iPriceBookID)
                    dblSH_HWArea = dblSH_HWArea * 2
                    dblTotalPriceByFormula = dblTotalPriceByFormula + dblSH_HWArea
                End If

            End If
        End If

        'If Jambliner(or Jambclip) is "No Jambliner" then we need to deduct from the total price
        If bIsLooseFrame = True And (bIsDoubleHung Or bIsSingleHung Or bIsDoubleHungBay Or bIsSingleHungBay) = True Then
            If strModel <> "XL Sterling" Then
                Dim dblJambCube As Single
                Dim dblJambSquare As Single

                Dim dblClip_HW As Single
                dblJambHardwareCharge = 0
                dblJambCube = 0
                dblJambSquare = 0
                ' Non-cottage units use the sash measure with twice the sash height; cottage units
                ' use sash plus glass height.
                If (bIsCombinationProducts = False) Or (bIsCombinationProducts And Not (bIsStnSH)) Then
                    dblJambHardwareCharge = dblSU_Width + 4 + (dblSU_Height * 2 + 6)
                    strSeriesCollection = "Sash"

                    If strModel.Contains("Traditional") Then
                        strSeriesCollection = "Sash Traditional::"
                    Else
                        strSeriesCollection = "Sash Sterling::"
                    End If

                    ' Height bands here differ from the sash path: up to 40 gives the width band,
                    ' above 40 but below 42 gives Height40, and 42 or more gives Height42; e.g.
                    ' width 30 at height 41 gives Height40.
                    If dblSU_Width <= 24 And dblSU_Height <= 40 Then
                        strSeriesCollection = strSeriesCollection + "Width24"
                    ElseIf dblSU_Width <= 24 And (dblSU_Height >= 40 And dblSU_Height < 42) Then
                        strSeriesCollection = strSeriesCollection + "Height40"
                    ElseIf dblSU_Width <= 24 And dblSU_Height > 40 Then
                        strSeriesCollection = strSeriesCollection + "Height42"

                    ElseIf dblSU_Width <= 32 And dblSU_Height <= 40 Then
                        strSeriesCollection = strSeriesCollection + "Width32"
                    ElseIf dblSU_Width <= 32 And (dblSU_Height >= 40 And dblSU_Height < 42) Then
                        strSeriesCollection = strSeriesCollection + "Height40"
                    ElseIf dblSU_Width <= 32 And dblSU_Height > 40 Then
                        strSeriesCollection = strSeriesCollection + "Height42"

                    ElseIf dblSU_Width <= 36 And dblSU_Height <= 40 Then
                        strSeriesCollection = strSeriesCollection + "Width36"
                    ElseIf dblSU_Width <= 36 And (dblSU_Height >= 40 And dblSU_Height < 42) Then
                        strSeriesCollection = strSeriesCollection + "Height40"
                    ElseIf dblSU_Width <= 36 And dblSU_Height > 40 Then
                        strSeriesCollection = strSeriesCollection + "Height42"

                    ElseIf dblSU_Width > 36 And dblSU_Height <= 40 Then
                        strSeriesCollection = strSeriesCollection + "Width40"
                    ElseIf dblSU_Height <= 40 Then
                        strSeriesCollection = strSeriesCollection + "Height40"
                    Else
                        strSeriesCollection = strSeriesCollection + "Height42"
                    End If
                ElseIf bIsCombinationProducts And bIsStnSH Then
                    dblJambHardwareCharge = oGlassSU.Width + oGlassSU.Height
                    strSeriesCollection = "Cottage Sash::" + strModel
                    dblJambHardwareCharge = dblSU_Width + 4 + (dblSU_GlassHt + dblSU_Height + 6)
                End If

                ' The coefficient variables are reloaded for the jamb key, replacing the values
                ' used in the main formula.
                strItemValue = "-"
                'Price Formula
                strItemValue = "UIcharge1"
                dblUICharge1 = oSU.LookupPricingAttr(strSeries, "624", strSeriesCollection, strItemValue, iPriceBookID)

                strItemValue = "UIcharge2"
                dblUICharge2 = oSU.LookupPricingAttr(strSeries, "624", strSeriesCollection, strItemValue, iPriceBookID)

                strItemValue = "UIcharge3"
                dblUICharge3 = oSU.LookupPricingAttr(strSeries, "624", strSeriesCollection, strItemValue, iPriceBookID)

                strItemValue = "Adjustment"
                dblAdditional = oSU.LookupPricingAttr(strSeries, "624", strSeriesCollection, strItemValue, iPriceBookID)

                ' The jamb measure is cubed and squared the same way as the main measure.
                dblW_Factor = dblJambHardwareCharge
                dblJambCube = dblW_Factor ^ dblXPow3
                dblJambSquare = dblW_Factor ^ dblXPow2
                dblClip_HW = 0
                ' Only three named series produce a jamb price; any other series leaves it 0, so
                ' nothing is deducted.
                If strSeriesName = "Ultra Series" And bIsSingleSliding <> True And bIsDoubleSliding <> True And bIsTripleSliding <> True And bIsQuadSliding <> True Then
                    dblClip_HW = (dblUICharge1 * dblJambCube) + (dblUICharge2 * dblJambSquare) + (dblUICharge3 * dblJambHardwareCharge) + dblAdditional
                ElseIf strSeriesName = "Heritage Series" Then
                    If strSeriesCollection <> "Sash Traditional::Height40" And strSeriesCollection <> "Sash Traditional::Height42" Then
                        dblClip_HW = (dblUICharge1 * dblJambCube) + (dblUICharge2 * dblJambSquare) + (dblUICharge3 * dblJambHardwareCharge) + dblAdditional
                    Else
                        dblClip_HW = (dblUICharge1 * dblJambCube) + (dblUICharge2 * dblJambSquare) + (dblUICharge3 * dblJambHardwareCharge) + dblAdditional
                    End If
                ElseIf strSeriesName = "Classic Series" Then
                    dblClip_HW = (dblUICharge1 * dblJambCube) + (dblUICharge2 * dblJambSquare) + (dblUICharge3 * dblJambHardwareCharge) + dblAdditional
                End If
                ' Non-bay units subtract the jamb price, while bays replace the total with it.
                If bIsDoubleHungBay = False And bIsSingleHungBay = False Then
                    dblTotalPriceByFormula = dblTotalPriceByFormula - dblClip_HW
                Else
                    dblTotalPriceByFormula = dblClip_HW
                End If

                ' With no jambliner, the doubled hardware lookup on the glass height is
                ' subtracted.
                If strJambliner = "No Jambliner" Then
                    dblWOver = oGlassSU.Height
                    strDesc = "-"
                    dblSH_HWArea = DataAccess.LookupPricingDim(strDesc, "37", 0, dblWOver, eReturnCode, iPriceBookID)
                    dblSH_HWArea = dblSH_HWArea * 2
                    dblTotalPriceByFormula = dblTotalPriceByFormula - dblSH_HWArea
                End If
            End If
        End If

        If bIsSingleSliding = True Or bIsDoubleSliding = True Or bIsTripleSliding = True Or bIsQuadSliding = True Then
            ' Sliding units discard the earlier total and use a linear formula, e.g. 2.5 × 84 +
            ' 100 = 310.
            dblTotalPriceByFormula = dblUICharge1 * dblXVal + dblAdditional
            ' Only one series runs the width check, although a second name also enters this block.
            If strSeriesName = "Ultra Series" Or strSeriesName.Contains("Vista Luxe") Then
                Dim dblWidthCharge As Single = 0
                Dim bWidthOversized As Boolean = False
                Dim dblWidthOver As Single
                strSeriesCollection = "ALL"
                strItemValue = "GreaterThanWidth"
                strSeries = strSeriesName
                If bIsSingleSliding = True Then
                    strSeriesCollection = "SingleSliding"
                ElseIf bIsDoubleSliding = True Then
                    strSeriesCollection = "DoubleSliding"
                ElseIf bIsTripleSliding = True Then
                    strSeriesCollection = "TripleSliding"
                ElseIf bIsQuadSliding = True Then
                    strSeriesCollection = "QuadSliding"
                End If
                If strSeriesName = "Ultra Series" Then
                    strItemValue = "WidthSize"
                    ' The WidthSize row for the sliding type is a width threshold; a glass width
                    ' above it adds the GreaterThanWidth row from the ALL key.
                    dblWidthOver = oSU.LookupPricingAttr(strSeries, "624", strSeriesCollection, strItemValue, iPriceBookID)
                    If oGlassSU.Width > dblWidthOver Then
                        bWidthOversized = True
                    End If
                    If bWidthOversized = True Then
                        strSeriesCollection = "ALL"
                        strItemValue = "GreaterThanWidth"
                        dblWidthCharge = oSU.LookupPricingAttr(strSeries, "624", strSeriesCollection, strItemValue, iPriceBookID)
                        dblTotalPriceByFormula = dblTotalPriceByFormula + dblWidthCharge
                    End If
                End If
            End If
            ' Custom sizes add the SpecialSize row times the panel count: 2 for single and double,
            ' 3 for triple and 4 for quad, e.g. 40 × 3 = 120.
            If bIsCustomSizeUnit = True Then
                Dim dblSpecial As Single = 0
                strSeriesCollection = "ALL"
                strItemValue = "SpecialSize"
                dblSpecial = oSU.LookupPricingAttr(strSeries, "624", strSeriesCollection, strItemValue, iPriceBookID)
                If bIsSingleSliding = True Or bIsDoubleSliding = True Then
                    dblSpecial = dblSpecial * 2
                ElseIf bIsTripleSliding = True Then
                    dblSpecial = dblSpecial * 3
                ElseIf bIsQuadSliding = True Then
                    dblSpecial = dblSpecial * 4
                End If
                dblTotalPriceByFormula = dblTotalPriceByFormula + dblSpecial
            End If
        End If

        ' The total is rounded with precision argument 1 in the Up direction before it is
        ' returned.
        dblTotalPriceByFormula = MathHelpers.Round(dblTotalPriceByFormula, 1, GeneralMath.RoundDirection.Up)
        Return dblTotalPriceByFormula
    End Function

End Class
