' Custom pricing functions for a window-pricing library. Each one takes the shared context and one
' window and reads that window's dimensions, flags and question answers, or those of its parent
' window set. From these it builds key strings and sends them, with the window's price book ID, to
' a pricing-attribute lookup. The lookup goes through either DataAccess.LookupPricingAttr with a
' named table or the window's own LookupPricingAttr with a numeric table ID. The functions share
' no state and can be called in any order. Each returns 0 when none of its branches matches.
Option Strict Off
Option Explicit On
Imports System.Math
Imports Microsoft.VisualBasic
Imports VB = Microsoft.VisualBasic
Imports WeltaRia
Imports ZALDETIA.Services
Imports ZALDETIA.Services.PricingSupport
Imports TormeVex
Imports ZALDETIA.DataAccessInterface
Imports WeltaRia.PKLibrary.SharedLibrary
Partial Public Class TaldaNix_2021
    Inherits VSAPKLibrary

#Region " Custom Functions "


    ''' <summary>
    ''' Price depends on the CC_IsCustomWidthUnit and CC_IsSashKit flags. A custom-width unit that
    ''' is not a sash kit is priced only when its width needs rounding up. A sash kit is priced from
    ''' a glass-dependent table. Every other window returns 0.
    ''' </summary>
    Private Function OversizedCottageNonStdwidth(ByVal oCommon As VSACommon, ByVal oWindow As Window) As Single
        '********************************* CUSTOM PRICING FUNCTION **************************************
        '                              LINE & PRICE ID: Cottage Non-std Width 2021 - 11000
        '            Used for Pricing SKUs: CO-Pricing 2021
        '            Used on Pricing Gadgets:
        '************************************************************************************************

        OversizedCottageNonStdwidth = 0
        Dim Price As Single = 0
        Dim dblWidth As Single
        Dim dblHeight As Single
        Dim oWindowset As WeltaRia.WindowSet
        Dim oCurrentSelectedWindow As Window
        Dim intPriceBookID As Integer
        Dim Char415 As String
        Dim Char415F As String
        Dim Char415I As String
        Dim Char415T As String
        Dim Char417F As String
        Dim Char417I As String
        Dim Char417T As String
        Dim Oversized As String
        Dim Sum415 As Single
        Dim Sum417 As Single
        Dim newWidth As Single
        Dim CurProductTypeID As Object
        Dim NewProductTypeID As Object
        Dim prodCondit As Boolean
        Dim prodCondit2 As Boolean
        Dim prodConditVinyl As Boolean
        Dim prodCalSqFt As Single
        dblWidth = Nothing
        dblHeight = Nothing
        oCurrentSelectedWindow = oWindow
        Char415F = ""
        Char415I = ""
        Char415T = ""
        Char417F = ""
        Char417I = ""
        Char417T = ""
        Char415 = 0
        Oversized = ""
        Sum415 = 0
        Sum417 = 0
        CurProductTypeID = ""
        NewProductTypeID = ""
        Char415F = Nothing
        Char415I = Nothing
        Char415T = Nothing
        Char417F = Nothing
        Char417I = Nothing
        Char417T = Nothing
        Sum415 = Nothing
        Sum417 = Nothing
        Char415 = Nothing
        Oversized = Nothing
        ' The price book ID is passed to every lookup below, so the same window can price
        ' differently under another price book.
        intPriceBookID = GetPriceBookID(oWindow.LibraryObject)
        prodCondit = CC_IsCustomWidthUnit(oWindow)
        prodConditVinyl = CC_IsVinyl(oWindow)
        prodCondit2 = CC_IsSashKit(oWindow)
        ' The result of the shared "GetNextLargestBSWidth" custom value is compared with the
        ' window's own width further down to tell whether the width is off-standard.
        newWidth = CSSharedFunctions.CustomValue("GetNextLargestBSWidth", oCommon, oWindow)
        Dim frame As Single = 0
        ' The series ID is the row key for all three table lookups in this function.
        Char415 = oWindow.SeriesID
        Dim ProductTypeID As String = oWindow.BaseProductTypeID.ToString()
        Dim NewProductTypeIDSingle As String = oWindow.ProductTypeID.ToString()
        Dim ProductTypeIDString As Object = oWindow.BaseProductTypeID.ToString()
        Dim NewProductTypeID2 As Object = oWindow.ProductTypeID.ToString()
        Dim Glass As String = GetQuestionCurrentBackEndValue(oWindow, "Glass", "Glass", True, "")
        Dim Unit As String = GetQuestionCurrentBackEndValue(oWindow, "Unit", "Pricing Lookup", False, "")
        Dim Model As String = GetQuestionCurrentBackEndValue(oWindow, "Unit", "Model", False, "")

        ' When a window is both a custom-width unit and a sash kit, the ElseIf branch handles it,
        ' because the first test needs prodCondit2 to be False.
        If prodCondit = True And prodCondit2 = False Then
            ' All three parts must hold. The next larger width differs from the actual width, the
            ' Model answer is neither "Traditional" nor "Sterling", and the width is exactly 31.5
            ' or 35.5. For example, a 31.5 unit whose next larger width is 32 is priced, while a
            ' 33 unit is not and returns 0.
            If Not newWidth = oWindow.Width And Not (Model = "Traditional" Or Model = "Sterling") And (oWindow.Width = 31.5 Or oWindow.Width = 35.5) Then
                Char415I = Char415 & "||" & ProductTypeIDString
                Char415F = ProductTypeIDString
                ' Both glass cases use the same empty table name, the same second argument and the
                ' same series key, so glass does not change this price.
                If Glass.Contains("Single") Or Glass.Contains("No Glass") Then
                    ' Get Part from Price Table\Attribute
                    frame = DataAccess.LookupPricingAttr("", "1793", Char415, "", intPriceBookID)

                Else
                    ' Get Part from Price Table\Attribute
                    frame = DataAccess.LookupPricingAttr("", "1793", Char415, "", intPriceBookID)

                End If
            End If
        ElseIf prodCondit2 Then
            Char417I = " "
            Char417F = " "
            Dim VertFrameW1 As Single = 0
            Dim VertFrameW2 As Single = 0
            Dim VertFrameH1 As Single = 0
            Dim VertFrameH2 As Single = 0
            ' Only the first two vertical-sash subunits are read. If a window has fewer, the
            ' missing sizes stay 0.
            Dim Vsashes As WindowList = oWindow.SubUnits.GetByType(SubUnitTypes.Vertical_Sash)

            If Vsashes.Count > 0 Then
                VertFrameW1 = Vsashes(0).Width
                VertFrameH1 = Vsashes(0).Height
            End If
            If Vsashes.Count > 1 Then
                VertFrameW2 = Vsashes(1).Width
                VertFrameH2 = Vsashes(1).Height
            End If
            ' A sash counts as oversized when its width is over 40 or its height is over 42. For
            ' example, a 38 by 44 sash is marked, because only one of the two limits has to be
            ' exceeded.
            If VertFrameW1 > 40 Or VertFrameH1 > 42 Then
                Char417I = "Oversized"
            End If
            If VertFrameW2 > 40 Or VertFrameH2 > 42 Then
                Char417T = "Oversized"
            End If
            ' Any Glass answer containing "Single" or "No Glass" uses the SGL table. All other
            ' answers, such as an insulated one, use the INS table, keyed by series ID.
            If Glass.Contains("Single") Or Glass.Contains("No Glass") Then
                ' Get Part from Price Table\Attribute
                frame = DataAccess.LookupPricingAttr("Non-std Width DH Sash SGL 2017", "0", Char415, "", intPriceBookID)

            Else
                ' Get Part from Price Table\Attribute
                frame = DataAccess.LookupPricingAttr("Non-std Width DH Sash INS 2017", "0", Char415, "", intPriceBookID)


            End If

        End If
        ' frame is still 0 if no branch ran or the window failed the width test, so the function
        ' returns 0.
        Price = frame

        OversizedCottageNonStdwidth = Price
    End Function

    ''' <summary>
    ''' Prices the wide-stile add for radius shapes. The window shape sets a radius length and a
    ''' straight length, each scaled by its own per-unit rate from two tables keyed by the "Pricing
    ''' Lookup" answer. The sum is rounded and, for multi-sash transom frames, multiplied by the
    ''' sash count.
    ''' </summary>
    Private Function WideStileAdd(ByVal oCommon As VSACommon, ByVal oWindow As Window) As Single
        '********************************* CUSTOM PRICING FUNCTION **************************************
        '                              LINE & PRICE ID: Wide Stile Add
        '            Used for Pricing SKUs: CO - PRICING
        '            Used on Pricing Gadgets:
        '************************************************************************************************

        WideStileAdd = 0
        Dim Price As Single = 0

        Dim oCurrentSelectedWindow As Window
        Dim intPriceBookID As Integer
        Dim IsHalfRound As Boolean
        Dim IsEyebrow As Boolean
        Dim IsQuarterRound As Boolean
        Dim IsRightAngleTriangle As Boolean
        Dim StraightLine As Single = 0
        Dim Radius As Single = 0
        Dim Second_Dim13_value As Single = 0
        Dim Unit As String
        Dim FrameRadius As Single = 0
        Dim FrameStraight As Single = 0
        Dim SumRadStr As Single = 0
        Dim TotalDrop As Single = 0
        Dim TotalPrice As Single = 0
        Dim flagDropVisibility As Boolean = False
        Dim Drop As Single = 0
        Dim IsFullCircleOval As Boolean
        Dim IsGothic As Boolean
        Dim Width = oWindow.Width
        Dim Height = oWindow.Height
        Dim CurrentQuestAnswer As Object

        oCurrentSelectedWindow = oWindow
        intPriceBookID = GetPriceBookID(oWindow.LibraryObject)
        IsHalfRound = CC_IsHalfRound(oWindow)
        IsEyebrow = CC_IsEyebrow(oWindow)
        IsQuarterRound = CC_IsQuarterRound(oWindow)
        IsRightAngleTriangle = False
        IsFullCircleOval = CC_IsFullCircleOval(oWindow)
        IsGothic = CC_IsGothic(oWindow)
        ' The result is compared with True further down to choose whether the price is multiplied
        ' by the number of sash in the transom frame.
        CurrentQuestAnswer = CC_DoorTransom234Sash1Frame(oWindow)

        Unit = GetQuestionCurrentBackEndValue(oWindow, "Unit", "Pricing Lookup", False, "")
        ' Drop is used only when the window has both a "Drop" and a "Custom Drop" dimension and
        ' "Drop" is visible. Otherwise it stays 0, and the eyebrow formula then uses the full
        ' height.
        If Not oWindow.Dimensions("Drop") Is Nothing Then
            If Not oWindow.Dimensions("Custom Drop") Is Nothing Then
                If oWindow.Dimensions("Drop").Visible Then
                    flagDropVisibility = True
                    Drop = oWindow.Dimensions("Custom Drop").Value
                End If
            End If
        End If
        ' The shape checks run in this order, so a window flagged as more than one shape takes the
        ' first match. Half round with Width 48 and Height 36 gives Radius (48+72)/12 = 10 and
        ' StraightLine (36-24)*2/12 = 2.
        If IsHalfRound Then
            Radius = (Width + (Height * 2)) / 12
            StraightLine = (Height - (Width / 2))
            'STr 2 Adjustment
            StraightLine = StraightLine * 2 / 12
        ElseIf IsGothic Then
            ' The test reads as (Height <= Width) = False, so it is true only when Height is
            ' greater than Width. With Height 60 and Width 36, StraightLine is 30*2/12 = 5 and
            ' Radius is (60+36)/12 = 8.
            If Height <= Width = False Then
                StraightLine = (Height / 2) * 2 / 12
                Radius = ((Height / 2) * 2 + Width) / 12
            Else
                ' When the gothic window is no taller than it is wide, StraightLine keeps its
                ' starting value of 0.
                Radius = (Height * 2 + Width) / 12
            End If
        ElseIf IsEyebrow Then
            ' With Width 60, Height 30 and Drop 10, Radius is 5 and StraightLine is (30-10)*2/12 =
            ' 3.333.
            Radius = Width / 12
            StraightLine = (Height - (Drop)) * 2 / 12
        ElseIf IsQuarterRound Then

            ' With Width 24 and Height 36, Radius is 48/12 = 4 and StraightLine is (36+12)/12 = 4.
            Radius = (Width + Width) / 12
            StraightLine = (Height + (Height - Width)) / 12
        ElseIf IsFullCircleOval Then
            ' No straight length is set for a full circle or oval, so only the radius rate
            ' contributes.
            Radius = ((Width + Height) * 2) / 12
        Else
            ' Every other shape uses the width as the radius and twice the height as the straight
            ' length.
            Radius = Width / 12
            StraightLine = (Height * 2) / 12
        End If


        Dim prodCondit As Single = 0
        Dim prodCondit2 As Single = 0



        ' Each rate is looked up separately and multiplied by its own length. With Radius 10,
        ' StraightLine 2 and rates of 3 and 2, Price is 30 + 4 = 34.
        prodCondit = DataAccess.LookupPricingAttr("Radius Unit PF Wide Stiles - radius 2017", "0", Unit, "", intPriceBookID)
        FrameRadius = prodCondit * Radius
        prodCondit2 = DataAccess.LookupPricingAttr("Radius Unit PF Wide Stiles - straights 2017", "0", Unit, "", intPriceBookID)
        FrameStraight = prodCondit2 * StraightLine
        Price = FrameRadius + FrameStraight

        ' Round it here so we bake in the rounded number, not the full decimal number
        Price = MathHelpers.Round(Price, 0.05, CommonLibrary.GeneralMath.RoundDirection.AwayFromZero)

        ' CurrentQuestAnswer is an Object, so the comparison is resolved at run time under Option
        ' Strict Off.
        If CurrentQuestAnswer = True Then

            Dim getprodFrameBase2 As String = GetQuestionCurrentBackEndValue(oWindow, "Unit", "Number of Sash in Transom Frame", True, "")
            Dim sashNO As Single = 0
            ' Only the exact answers "2 Sash in 1 Frame", "3 Sash in 1 Frame" and "4 Sash in 1
            ' Frame" set a count. Any other answer leaves sashNO at 0, and the price becomes 0.
            If getprodFrameBase2 = "2 Sash in 1 Frame" Then
                sashNO = 2
            ElseIf getprodFrameBase2 = "3 Sash in 1 Frame" Then
                sashNO = 3
            ElseIf getprodFrameBase2 = "4 Sash in 1 Frame" Then
                sashNO = 4
            End If
            Price = Price * sashNO
        End If
        WideStileAdd = Price
    End Function

    ''' <summary>
    ''' Prices the energy performance add. The window is sorted into a size class, "NON-RECT", "A"
    ''' or "B", and that class is the row key for a window-level attribute lookup.
    ''' </summary>
    Private Function EnergyPerformanceAdd(ByVal oCommon As VSACommon, ByVal oWindow As Window) As Single
        '********************************* CUSTOM PRICING FUNCTION **************************************
        '                              LINE & PRICE ID: Energy Performance Add 2021 - 11000
        '            Used for Pricing SKUs: JV-Pricing 2021
        '            Used on Pricing Gadgets:
        '************************************************************************************************

        EnergyPerformanceAdd = 0
        Dim Price As Single = 0
        Dim dblWidth As Single
        Dim dblHeight As Single
        Dim oWindowset As WeltaRia.WindowSet
        Dim oCurrentSelectedWindow As Window
        Dim intPriceBookID As Integer
        Dim PFrameOrTube As String
        Dim char456 As Object
        Dim strAorB As String
        Dim IsSashKit As Object
        Dim IsRadiusHead As Boolean
        Dim IsGeometric As Boolean
        Dim intBoxSize As Single = 0
        dblWidth = oWindow.Width
        dblHeight = oWindow.Height
        oCurrentSelectedWindow = oWindow
        PFrameOrTube = " "
        intPriceBookID = GetPriceBookID(oWindow.LibraryObject)
        IsRadiusHead = CC_IsRadiusHead(oWindow)
        IsGeometric = CC_IsGeometric(oWindow)
        ' The box size comes from the shared "CalculateBoxSizeSqFt" custom value and is used as a
        ' second way into class "A".
        intBoxSize = CSSharedFunctions.CustomValue("CalculateBoxSizeSqFt", oCommon, oWindow)
        char456 = GetQuestionCurrentBackEndValue(oWindow, "Unit", "Pricing Lookup", False, "")
        strAorB = " "
        ' Radius-head and geometric windows take "NON-RECT" before any size test, whatever their
        ' size.
        If IsRadiusHead Or IsGeometric Then
            strAorB = "NON-RECT"
        ElseIf (dblWidth <= 30 And dblHeight <= 72) Or (intBoxSize <= 15) Then
            strAorB = "A"
        Else
            strAorB = "B"
        End If
        ' The lookup result is kept in a String and then converted to Single on the next line
        ' through Option Strict Off. A text that is not numeric would fail that conversion.
        PFrameOrTube = oWindow.LookupPricingAttr(strAorB, "456", "-", "-", intPriceBookID)
        Price = PFrameOrTube
        EnergyPerformanceAdd = Price
    End Function

#Region "Bay and Bow"

    ''' <summary>
    ''' Looks up the stock bow price. The table is chosen by the parent window set's "Number Wide"
    ''' answer, and the row and column come from the series name and the call-size display names.
    ''' </summary>
    Private Function StandardBowPrice(ByVal oCommon As VSACommon, ByVal oWindow As Window) As Single
        '********************************* CUSTOM PRICING FUNCTION **************************************
        '                              LINE & PRICE ID: Standard Bow Stock (14'-0" Overall) - 2012 Vinyl Windows - 111 - Vinyl Windows Casement - Vinyl
        '                                               2012 Vinyl Windows - 111 - Vinyl Windows Single Hung - Vinyl 
        '                                               

        '            Used for Pricing SKUs:    VW-PRICING
        '            Used on Pricing Gadgets:
        '************************************************************************************************

        StandardBowPrice = 0
        Dim Price As Single = 0
        Dim oCurrentSelectedWindow As Window
        Dim SeriesID As String
        Dim PriceBookID As Integer
        Dim MaxLites As Single = 0
        Dim Width As Object
        Dim Height As Object

        ' Without a parent window set, or without the "Number Wide" question, MaxLites stays 0, no
        ' table is chosen, and the price is 0.
        If Not oWindow.ParentWindowset Is Nothing Then
            If Not oWindow.ParentWindowset.LayoutQuestions("Number Wide") Is Nothing Then
                MaxLites = oWindow.ParentWindowset.LayoutQuestions("Number Wide").CurrentFloatValue
            End If
        End If

        SeriesID = oWindow.SeriesName
        ' The display names of the call-width and call-height answers are used as the lookup's
        ' column keys, not numeric sizes.
        Width = oWindow.Dimensions("Call Width").CurrentAnswer.DisplayName
        Height = oWindow.Dimensions("Call Height").CurrentAnswer.DisplayName

        PriceBookID = GetPriceBookID(oWindow.LibraryObject)


        ' Each count from 3 to 7 selects its own table ID. Any other count, such as 2 or 8,
        ' returns 0.
        If MaxLites = 3 Then
            Price = oWindow.LookupPricingAttr(SeriesID, "262", Width, Height, PriceBookID)
        ElseIf MaxLites = 4 Then
            Price = oWindow.LookupPricingAttr(SeriesID, "263", Width, Height, PriceBookID)
        ElseIf MaxLites = 5 Then
            Price = oWindow.LookupPricingAttr(SeriesID, "264", Width, Height, PriceBookID)
        ElseIf MaxLites = 6 Then
            Price = oWindow.LookupPricingAttr(SeriesID, "265", Width, Height, PriceBookID)
        ElseIf MaxLites = 7 Then
            Price = oWindow.LookupPricingAttr(SeriesID, "266", Width, Height, PriceBookID)
        End If

        StandardBowPrice = Price
    End Function
    ''' <summary>
    ''' Prices a stock bay. Casement bays use a part code built from the center width and the lite
    ''' count. Double- and single-hung bays either use a code from the flanker and center widths and
    ''' the window height, or, when formula pricing is on, use the shared
    ''' "ReturnStandardBowBayBasePriceByFormula" custom value.
    ''' </summary>
    Private Function StandardBayPrice(ByVal oCommon As VSACommon, ByVal oWindow As Window) As Single
        '********************************* CUSTOM PRICING FUNCTION **************************************
        '                              LINE & PRICE ID: Standard Bay Stock (14'-0" Overall) 2017 - 231 - Vinyl Windows Bays - Vinyl 
        '                                               
        '            Used for Pricing SKUs: VW-PRICING
        '            Used on Pricing Gadgets:
        '************************************************************************************************

        StandardBayPrice = 0
        Dim Price As Single = 0
        Dim oCurrentSelectedWindow As Window
        Dim IsCasementBay As Boolean
        Dim IsDoubleHungBay As Boolean
        Dim IsSingleHungBay As Boolean
        Dim IsVinyl As Boolean
        Dim IsCasementBow As Boolean
        Dim intPriceBookID As Integer
        Dim useformula As Boolean
        Dim FrameWidth As Single = 0
        Dim FrameHeight As Single = 0

        Dim FlankWidth As Single = 0
        Dim CtWidth As Single = 0
        Dim Width As Object
        Dim Height As Object
        Dim CenterPic As Object
        Dim Series As String
        Dim AngleDeflection As String
        Dim Bnpart As String
        Dim newWidth As Single = 0
        Dim MaxLites As Single = 0
        ' The Nothing checks guard only MaxLites. The frame-width, height and angle reads below go
        ' straight to ParentWindowset, so this function expects the window to have one.
        If Not oWindow.ParentWindowset Is Nothing Then
            If Not oWindow.ParentWindowset.LayoutQuestions("Number Wide") Is Nothing Then
                MaxLites = oWindow.ParentWindowset.LayoutQuestions("Number Wide").CurrentFloatValue
            End If
        End If

        IsCasementBay = CC_IsCasementBay(oWindow)
        IsDoubleHungBay = CC_IsDoubleHungBay(oWindow)
        IsSingleHungBay = CC_IsSingleHungBay(oWindow)
        IsVinyl = CC_IsVinyl(oWindow)
        IsCasementBow = CC_IsCasementBow(oWindow)
        intPriceBookID = GetPriceBookID(oWindow.LibraryObject)
        ' When CC_UseFormulaBasedPricing is set, double- and single-hung bays skip the table
        ' lookups and use the formula custom value.
        useformula = CC_UseFormulaBasedPricing(oWindow)

        FlankWidth = 0
        ' Casement bows measure the flanker from "Individual Frame Width", and every other window
        ' uses "Flanker Frame Width".
        If IsCasementBow Then
            FlankWidth = oWindow.ParentWindowset.Dimensions("Individual Frame Width").Value
        Else
            FlankWidth = oWindow.ParentWindowset.Dimensions("Flanker Frame Width").Value
        End If
        FrameHeight = oWindow.ParentWindowset.Dimensions("Overall Frame Height").Value

        Dim CenterPicCondition As Object = " "
        CenterPicCondition = GetQuestionCurrentBackEndValue(oWindow, "Unit", "Center Picture", True, "")

        CtWidth = 0
        ' The center width comes from "Center Frame Width" unless the window is a casement bow
        ' without a center picture. In that case the flanker width is used instead.
        If CenterPicCondition = "Yes" Then
            CtWidth = oWindow.ParentWindowset.Dimensions("Center Frame Width").Value
        ElseIf IsCasementBow Then
            CtWidth = oWindow.ParentWindowset.Dimensions("Flanker Frame Width").Value
        ElseIf CenterPicCondition <> "Yes" And Not IsCasementBow Then
            CtWidth = oWindow.ParentWindowset.Dimensions("Center Frame Width").Value
        End If
        Series = oWindow.SeriesName
        Width = oWindow.Dimensions("Call Width").CurrentAnswer.DisplayName
        Height = oWindow.Dimensions("Call Height").CurrentAnswer.DisplayName
        ' The angle of deflection is passed as text as the first key of every table lookup in this
        ' function.
        AngleDeflection = oWindow.ParentWindowset.Dimensions("Angle Of Deflection").CurrentAnswer.ToString()
        Bnpart = " "
        ' Inside the not-"Yes" branch the tests run in order. For example, a center width of 48
        ' with 3 wide and a Center Picture answer of "No" matches none of the earlier lines and
        ' becomes "W2P". A pair that matches no line leaves Bnpart as a single space, and that is
        ' still used as the key.
        If IsCasementBay Then
            If CenterPicCondition = "Yes" Then
                If CtWidth = 48 Then
                    Bnpart = "W2P"
                ElseIf CtWidth = 72 Then
                    Bnpart = "W3P"
                End If
            ElseIf Not (CenterPicCondition = "Yes") Then
                If CtWidth = 24 And MaxLites = 3 Then
                    Bnpart = "W1"
                ElseIf CtWidth = 24 And MaxLites = 4 Then
                    Bnpart = "W2"
                ElseIf CtWidth = 24 And MaxLites = 5 Then
                    Bnpart = "W3"
                ElseIf CtWidth = 48 And MaxLites = 4 Then
                    Bnpart = "W2"
                ElseIf CtWidth = 72 And MaxLites = 5 Then
                    Bnpart = "W3"
                ElseIf (CtWidth = 48 And CenterPicCondition = "No" And MaxLites = 3) Then
                    Bnpart = "W2P"
                ElseIf (CtWidth = 72 And CenterPicCondition = "No" And MaxLites = 3) Then
                    Bnpart = "W3P"
                End If
            End If
            ' Only the three exact series names choose a table. Any other series name returns 0.
            If Series = "Classic Series" Then
                Price = oWindow.LookupPricingAttr(AngleDeflection, "267", Bnpart, Height, intPriceBookID)
            ElseIf Series = "Heritage Series" Then
                Price = oWindow.LookupPricingAttr(AngleDeflection, "268", Bnpart, Height, intPriceBookID)
            ElseIf Series = "Ultra Series" Then
                Price = oWindow.LookupPricingAttr(AngleDeflection, "269", Bnpart, Height, intPriceBookID)
            End If
        ElseIf (IsDoubleHungBay Or IsSingleHungBay) And useformula = False Then
            Dim swidth As Object = " "
            ' A center width of exactly 53.5 gives "4-4", and every other width gives "5-0".
            If CtWidth = 53.5 Then
                Bnpart = "4-4"
            Else
                Bnpart = "5-0"
            End If

            ' Each height is matched in both its exact form and its three-decimal form, so 52.4375
            ' and 52.438 both count. A flanker width of 21.5 at height 56.438 gives "16x24". A
            ' combination that is not listed leaves swidth as a single space.
            If FlankWidth = 21.5 And (oWindow.Height = 52.4375 Or oWindow.Height = 52.438) Then
                swidth = "16x22"
            ElseIf FlankWidth = 21.5 And (oWindow.Height = 56.4375 Or oWindow.Height = 56.438) Then
                swidth = "16x24"
            ElseIf FlankWidth = 25.5 And (oWindow.Height = 52.4375 Or oWindow.Height = 52.438) Then
                swidth = "20x22"
            ElseIf FlankWidth = 25.5 And (oWindow.Height = 56.4375 Or oWindow.Height = 56.438) Then
                swidth = "20x24"
            ElseIf FlankWidth = 25.5 And (oWindow.Height = 64.4375 Or oWindow.Height = 64.438) Then
                swidth = "20x28"
            End If
            ' Here "Classic Series" uses table 271 and "Heritage Series" uses 270, the reverse of
            ' their order in the casement branch above.
            If Series = "Classic Series" Then
                Price = oWindow.LookupPricingAttr(AngleDeflection, "271", swidth, Bnpart, intPriceBookID)
            ElseIf Series = "Heritage Series" Then
                Price = oWindow.LookupPricingAttr(AngleDeflection, "270", swidth, Bnpart, intPriceBookID)
            ElseIf Series = "Ultra Series" Then
                Price = oWindow.LookupPricingAttr(AngleDeflection, "272", swidth, Bnpart, intPriceBookID)
            End If
        ElseIf (IsDoubleHungBay Or IsSingleHungBay) And useformula = True Then

            ' This path ignores Bnpart and the angle. The shared custom value supplies the whole
            ' price.
            Price = CustomValue("ReturnStandardBowBayBasePriceByFormula", oCommon, oWindow)

        End If
        StandardBayPrice = Price
    End Function
    ''' <summary>
    ''' Looks up a bay base charge by series ID. An angle of exactly "90" uses the 90-degree table,
    ''' and any other angle text, including an empty one, uses the standard table.
    ''' </summary>
    Private Function BowBayBaseCharge(ByVal oCommon As VSACommon, ByVal oWindow As Window) As Single
        '********************************* CUSTOM PRICING FUNCTION **************************************
        '                              LINE & PRICE ID: Bay Base Charge CS
        '            Used for Pricing SKUs:
        '            Used on Pricing Gadgets:
        '************************************************************************************************

        BowBayBaseCharge = 0
        Dim Price As Single = 0
        Dim intPriceBookID As Integer
        Dim SeriesID As String
        Dim AngleDeflection As String

        SeriesID = oWindow.SeriesID
        AngleDeflection = oWindow.ParentWindowset.Dimensions("Angle Of Deflection").CurrentAnswer.ToString()
        intPriceBookID = GetPriceBookID(oWindow.LibraryObject)
        If AngleDeflection <> "90" Then
            Price = DataAccess.LookupPricingAttr("Bay Base Charge CS 2017", "0", SeriesID, "", intPriceBookID)


        Else
            Price = DataAccess.LookupPricingAttr("Bay Base Charge CS - 90 Degree 2017", "0", SeriesID, "", intPriceBookID)

        End If
        BowBayBaseCharge = Price

    End Function
    ''' <summary>
    ''' Prices bow and bay brackets. The part code depends on the unit type, whether it is vinyl,
    ''' the frame widths, the angle and the lite count, and the branch order decides which code a
    ''' window with several flags receives.
    ''' </summary>
    Private Function BowBayBracketPrice(ByVal oCommon As VSACommon, ByVal oWindow As Window) As Single
        '********************************* CUSTOM PRICING FUNCTION **************************************
        '                              LINE & PRICE ID: Bay Brackets - DH - non-vinyl 2017 
        '            Used for Pricing SKUs: ."
        '            Used on Pricing Gadgets: 
        '************************************************************************************************

        BowBayBracketPrice = 0
        Dim Price As Single = 0
        Dim Bracket As Single
        Dim IsCasementBay As Boolean
        Dim IsDoubleHungBay As Boolean
        Dim IsSingleHungBay As Boolean
        Dim SashConfig As String
        Dim CSsize As Object
        Dim Obpart As String
        Dim Width As Single = 0
        Dim Linesize As Single = 0
        Dim FlankWidth As Single = 0
        Dim CtWidth As Single = 0
        Dim Series As String
        Dim Height As Object
        Dim AngleDeflection As String
        Dim intPriceBookID As Integer
        Dim CenterPicCondition As Object
        Dim MaxLites As Single = 0
        Dim IsCasementBow As Boolean
        Dim IsOversizedBay As Boolean
        Dim IsOversizedBow As Boolean
        Dim IsStandardBow As Boolean
        Dim IsStandardBay As Boolean
        Dim IsVinyl As Boolean
        Dim Unit As String
        ' MaxLites stays 0 when there is no parent window set or no "Number Wide" question. A
        ' casement bow then gets a single-space part code.
        If Not oWindow.ParentWindowset Is Nothing Then
            If Not oWindow.ParentWindowset.LayoutQuestions("Number Wide") Is Nothing Then
                MaxLites = oWindow.ParentWindowset.LayoutQuestions("Number Wide").CurrentFloatValue
            End If
        End If

        IsCasementBay = CC_IsCasementBay(oWindow)
        IsDoubleHungBay = CC_IsDoubleHungBay(oWindow)
        IsSingleHungBay = CC_IsSingleHungBay(oWindow)
        IsCasementBow = CC_IsCasementBow(oWindow)
        IsVinyl = CC_IsVinyl(oWindow)
        IsOversizedBay = CC_IsOversizedBay(oWindow)
        IsOversizedBow = CC_IsOversizedBow(oWindow)
        IsStandardBow = CC_IsStandardSizeBow(oWindow)
        IsStandardBay = CC_IsStandardSizeBay(oWindow)
        Unit = GetQuestionCurrentBackEndValue(oWindow, "Unit", "Pricing Lookup", False, "")

        Series = oWindow.SeriesName
        CSsize = " "
        AngleDeflection = oWindow.ParentWindowset.Dimensions("Angle Of Deflection").CurrentAnswer.ToString()
        Obpart = " "

        intPriceBookID = GetPriceBookID(oWindow.LibraryObject)
        Bracket = 0
        Linesize = 0
        ' Casement bows are tested first, so a casement bow never reaches the bay branches below.
        If IsCasementBow = True Then
            FlankWidth = oWindow.ParentWindowset.Dimensions("Individual Frame Width").Value
        Else
            FlankWidth = oWindow.ParentWindowset.Dimensions("Flanker Frame Width").Value
        End If

        CenterPicCondition = " "
        CenterPicCondition = GetQuestionCurrentBackEndValue(oWindow, "Unit", "Center Picture", True, "")

        ' For a casement bay both answers read "Center Frame Width". For double- and single-hung
        ' bays without a center picture, the flanker width is used instead.
        If IsCasementBay = True Then
            If CenterPicCondition = "Yes" Then
                CtWidth = oWindow.ParentWindowset.Dimensions("Center Frame Width").Value
            Else
                CtWidth = oWindow.ParentWindowset.Dimensions("Center Frame Width").Value
            End If
        ElseIf IsDoubleHungBay = True Or IsSingleHungBay = True Then
            If CenterPicCondition = "Yes" Then
                CtWidth = oWindow.ParentWindowset.Dimensions("Center Frame Width").Value
            Else
                CtWidth = oWindow.ParentWindowset.Dimensions("Flanker Frame Width").Value

            End If
        End If
        ' This call-height display name is the default size key. It is replaced below for casement
        ' bows that are not standard size.
        Height = oWindow.ParentWindowset.Dimensions("Call Height").CurrentAnswer.DisplayName
        Dim Char567 As Object
        ' Three and four lites share part code "4". Counts from 5 to 7 map to their own code.
        If IsCasementBow = True Then
            If MaxLites = 3 Then
                Obpart = "4"
            ElseIf MaxLites = 4 Then
                Obpart = "4"
            ElseIf MaxLites = 5 Then
                Obpart = "5"
            ElseIf MaxLites = 6 Then
                Obpart = "6"
            ElseIf MaxLites = 7 Then
                Obpart = "7"
            End If
            ' Bows that are not standard size are keyed by a size band from the flanker width. A
            ' width of 26 falls in the "<= 28" band and gives "2-4 (L-Series)", and any width over
            ' 30 gives "3-0 (E-Series)".
            If IsStandardBow = False Then
                If FlankWidth <= 20 Then
                    Height = "1-8 (N-Series)"
                ElseIf FlankWidth <= 24 Then
                    Height = "2-0 (W-Series)"
                ElseIf FlankWidth <= 28 Then
                    Height = "2-4 (L-Series)"
                ElseIf FlankWidth <= 30 Then
                    Height = "2-6 (X-Series)"
                Else
                    Height = "3-0 (E-Series)"
                End If
            End If
            Linesize = oWindow.LookupPricingAttr(Obpart, "281", Height, "-", intPriceBookID)
        ElseIf IsCasementBay Then
            Dim BracketTypePart As String = " "
            Dim GlassConfig As String = "casement"
            Dim Sashtopart As String = "non-vinyl"
            ' For non-vinyl casement bays with a center picture, the code is "2" up to a center
            ' width of 48 and "3" above it. Without a center picture, either 5 lites or a center
            ' width of 48 or more gives "3".
            If IsVinyl = False Then
                Sashtopart = "non-vinyl"
                If CenterPicCondition = "Yes" Then
                    If CtWidth <= 48 Then
                        BracketTypePart = "2"
                    Else
                        BracketTypePart = "3"
                    End If

                ElseIf CenterPicCondition <> "Yes" Then
                    If MaxLites = 5 Or CtWidth >= 48 Then
                        BracketTypePart = "3"
                    Else
                        BracketTypePart = "2"
                    End If
                End If
            ElseIf IsVinyl = True Then
                ' The vinyl tests run in order. A 30-degree angle gives "2M" up to a width of 48
                ' and "3M" above it. Other angles give "2L" up to 48 and "3L" above it, so a 72
                ' center at 45 degrees gives "3L".
                Sashtopart = "vinyl"
                If CtWidth <= 48 And AngleDeflection = "30" Then
                    BracketTypePart = "2M"
                ElseIf AngleDeflection = "30" Then
                    BracketTypePart = "3M"
                ElseIf CtWidth <= 48 And AngleDeflection <> "30" Then
                    BracketTypePart = "2L"
                ElseIf CtWidth >= 48 Then
                    BracketTypePart = "3L"
                End If
            End If
            Linesize = oWindow.LookupPricingAttr(BracketTypePart, "289", Sashtopart, GlassConfig, intPriceBookID)
        ElseIf (IsDoubleHungBay Or IsSingleHungBay) And IsVinyl = True Then
            Dim BracketTypePart As String = " "
            Dim Sect3CasementBow As String = "DH"
            Dim Sashtopart As String = "vinyl"
            ' In effect, a 30-degree angle gives "3S" for a flanker width of 24 or less and "3M"
            ' for a wider one. Any other angle gives "3M" for 24 or less and "3L" for a wider one.
            If FlankWidth <= 24 And AngleDeflection = "30" Then

                BracketTypePart = "3S"
            ElseIf AngleDeflection = "30" Then
                BracketTypePart = "3M"
            ElseIf FlankWidth <= 24 And AngleDeflection <> "30" Then
                BracketTypePart = "3M"
            ElseIf AngleDeflection = "30" Then
                BracketTypePart = "3L"
            Else
                BracketTypePart = "3L"
            End If
            Linesize = oWindow.LookupPricingAttr(BracketTypePart, "289", Sashtopart, Sect3CasementBow, intPriceBookID)
        ElseIf (IsDoubleHungBay Or IsSingleHungBay) And IsVinyl = False Then
            ' Non-vinyl double- and single-hung bays skip the part codes and look up a named table
            ' by the "Pricing Lookup" answer.
            Linesize = DataAccess.LookupPricingAttr("Bay Brackets - DH - non-vinyl 2017", "0", Unit, "", intPriceBookID)

        End If
        ' Windows that match no branch, such as a double-hung bow that is not a bay, keep Linesize
        ' at 0 and return 0.
        Bracket = Linesize

        BowBayBracketPrice = Bracket
    End Function
#End Region
#End Region

#Region " Pricing Functions "


#End Region

End Class
