' Computes oversize surcharges and base prices for windows and transoms. Each function reads a
' unit's answered questions and dimensions, then combines price-book lookups with square-foot,
' perimeter or linear-inch quantities. Every function gets the price book ID from the unit's
' library object and passes it to all of its lookups. Several functions walk the ParentWindow
' chain to the top-level unit, but only OversizedSterlingAdd and OversizedMultiWideTransomPrice
' read from that top unit. The functions share no fields and each returns a Single, so they can be
' called in any order; where a function skips pricing it returns 0.
Option Strict Off
Option Explicit On

Imports System.Math
Imports WeltaRia
Imports WeltaRia.ZALDETIAFramework
Imports WeltaRia.WindowsFormsApplication
Imports TormeVex.GeneralMath
Imports TormeVex.GeneralMath.RoundDirection
Imports WeltaRia.ScreenWeb
Imports System.Windows
Imports WeltaRia.Data
Partial Public Class TaldaNix_2021


    Inherits VSAPKLibrary

    ''' <summary>
    ''' Charge is the per-square-foot rate from attribute "124" times the enlarged sash area
    ''' (topsashSQFT). For single glazing, a "SGLDEDUCT" rate times the bare glass area (sashSQFT)
    ''' is then subtracted, and the result is rounded half up.
    ''' </summary>
    Private Function OversizedGASquareFootCharge(ByVal oCommon As VSACommon, ByVal oWindow As Window) As Single


        Dim bRegularSash As Boolean
        Dim bVistaLuxe As Boolean
        Dim bSlidingDoor As Boolean
        Dim oWin As WindowList

        Dim lPrice As Integer

        Dim Subsashwidth As Single
        Dim Subsashheight As Single
        Dim sashSQFT As Single
        Dim PricePer144 As Object
        Dim offset As Single

        Dim frameOS As Window
        Dim frameconstruct As String
        Dim glassType As String
        Dim seriesname As String

        Dim topsashSQFT As Single

        OversizedGASquareFootCharge = 0
        Dim CustomGA As Single = 0

        offset = 0
        Dim totalsubtract As Single = 0
        Dim subtractpriceper144 As Single = 0
        Dim SashMaterial As String

        frameOS = oWindow
        Do While (frameOS.ParentWindow) IsNot Nothing
            frameOS = frameOS.ParentWindow
        Loop

        lPrice = Me.GetPriceBookID(oWindow.LibraryObject)

        glassType = GetQuestionCurrentBackEndValue(oWindow, "Glass", "Glass", True)
        frameconstruct = GetQuestionCurrentBackEndValue(oWindow, "Unit", "Model", True)


        bRegularSash = CC_IsRegularStiles(oWindow)
        bVistaLuxe = CC_IsVistaLuxe(oWindow)
        bSlidingDoor = CC_IsSlidingDoor(oWindow)

        SashMaterial = GetQuestionCurrentBackEndValue(oWindow, "Unit", "Sash Material", True)

        seriesname = oWindow.SeriesName

        topsashSQFT = 0
        sashSQFT = 0
        Subsashwidth = 0
        Subsashheight = 0

        oWin = New WindowList

        Dim oGlass As Window
        ' Only the first Glass subunit is measured; with no Glass subunit both areas stay 0, so
        ' the charge is 0.
        For Each oGlass In FindSubUnits(oWindow, "Glass")
            oWin.Add(oGlass)
        Next

        If oWin.Count > 0 Then
            Subsashwidth = oWin.Item(0).Width
            Subsashheight = oWin.Item(0).Height
            ' Bare glass area, taken before any enlargement, is the base for the single-glazed
            ' deduction. For example, 30 x 40 glass gives 1200 / 144 = 8.33 sq ft.
            sashSQFT = (Subsashwidth * Subsashheight / 144)


            'Stile and Rail color
            If frameconstruct = "Garden-Aire" Or (frameconstruct = "Complementary Forgent - Wood" Or bVistaLuxe = True) And bSlidingDoor = True Then
                ' Reached for "Garden-Aire", or for sliding doors that are "Complementary Forgent
                ' - Wood" or VistaLuxe. VB's And binds tighter than Or, so the sliding-door test
                ' does not apply to "Garden-Aire". Regular stiles add less width and height than
                ' other stiles, and "Extruded" sash material adds a slightly larger height than
                ' any other material.
                If bRegularSash = True Then
                    Subsashwidth = Subsashwidth + 5
                    If SashMaterial = "Extruded" Then
                        Subsashheight = Subsashheight + 4.6875
                    Else
                        Subsashheight = Subsashheight + 4.65625
                    End If
                Else
                    Subsashwidth = Subsashwidth + 8.25
                    If SashMaterial = "Extruded" Then
                        Subsashheight = Subsashheight + 11.21875
                    Else
                        Subsashheight = Subsashheight + 11.1875
                    End If
                End If
            End If

            ' Enlarged area. For example, 30 x 40 glass with regular stiles and extruded sash
            ' becomes 35 x 44.6875, giving 1564.06 / 144 = 10.86 sq ft; units that skip the block
            ' above keep the bare glass area.
            topsashSQFT = (Subsashwidth * Subsashheight / 144)

        End If

        PricePer144 = " "
        ' The glass answer selects the rate column: exactly "Single Glazed" gives "SGL", and any
        ' other answer, including empty, gives "HK".
        If glassType = "Single Glazed" Then
            PricePer144 = "SGL"
        Else
            PricePer144 = "HK"
        End If

        ' VistaLuxe units are priced on the "Ultra Series" row of the attribute table.
        If seriesname = "VistaLuxe Collection" Then seriesname = "Ultra Series"

        offset = oWindow.LookupPricingAttr(PricePer144, "124", seriesname, "-", lPrice)

        CustomGA = offset * topsashSQFT

        If PricePer144 = "SGL" Then

            ' The deduction uses the same attribute and series row as the rate above, only with
            ' the "SGLDEDUCT" key.
            subtractpriceper144 = oWindow.LookupPricingAttr("SGLDEDUCT", "124", seriesname, "-", lPrice)
            totalsubtract = sashSQFT * subtractpriceper144
            CustomGA = CustomGA - totalsubtract

        End If

        ' Rounding happens only once, after the deduction, so the deduction may make the result
        ' negative.
        CustomGA = SharedLibrary.MathHelpers.Round(CustomGA, 1, RoundDirection.roundHalfUp)
        OversizedGASquareFootCharge = CustomGA

    End Function

    ''' <summary>
    ''' Price is the per-square-foot rate from attribute "131" times one of three areas. A sash kit
    ''' uses the full unit area. A "Magnum" model uses the added top width times the added top and
    ''' bottom heights. Any other model uses the unit size less fixed frame deductions. For example,
    ''' a 40 x 60 non-Magnum unit gives 38.5 x 57.5 / 144 = 15.37 sq ft, while as a sash kit it
    ''' gives 2400 / 144 = 16.67 sq ft.
    ''' </summary>
    Private Function OversizedSashKitPrice(ByVal oCommon As VSACommon, ByVal oWindow As Window) As Single


        Dim OversizedFrame As Window
        Dim lPrice As Integer
        Dim bSashKit As Boolean
        Dim price As Single
        OversizedSashKitPrice = 0
        Dim SashKitPrice As Single = 0
        Dim TotalFrameSqFt As Single
        Dim TotalSubSashSqFt As Single
        Dim frameconstruct As String
        Dim glass As String
        Dim seriesname As String
        Dim sashmaterial As String

        Dim TotalRoughOpeningSqFt As Single
        Dim AddedTopWidth As Single
        Dim AddedTopHeight As Single
        Dim AddedBottomHeight As Single
        Dim Width As Single
        Dim Height As Single
        Dim AddedFrameWidth As Single
        Dim AddedFrameHeight As Single
        Dim TotalSubSashPlusTopBand As Single
        price = 0

        OversizedFrame = oWindow
        Do While (OversizedFrame.ParentWindow) IsNot Nothing
            OversizedFrame = OversizedFrame.ParentWindow
        Loop

        lPrice = Me.GetPriceBookID(oWindow.LibraryObject)

        glass = GetQuestionCurrentBackEndValue(oWindow, "Glass", "Glass", True)
        frameconstruct = GetQuestionCurrentBackEndValue(oWindow, "Unit", "Model", True)
        seriesname = oWindow.SeriesName
        sashmaterial = GetQuestionCurrentBackEndValue(oWindow, "Unit", "Sash Material", True)

        TotalRoughOpeningSqFt = CSSharedFunctions.CustomValue("CalculateBoxSizeSqFt", oCommon, oWindow)
        ' These custom calculations are passed Nothing instead of oCommon, and their results feed
        ' only the "Magnum" area.
        AddedTopWidth = CSSharedFunctions.CustomValue("CalculateTopSashOSMWidth", Nothing, oWindow)
        AddedTopHeight = CSSharedFunctions.CustomValue("CalculateTopSashOSMHeight", Nothing, oWindow)
        AddedBottomHeight = CSSharedFunctions.CustomValue("CalculateBottomSashOSMHeight", Nothing, oWindow)
        bSashKit = CC_IsSashKit(oWindow)

        Width = 0
        Height = 0
        AddedFrameWidth = 0
        AddedFrameHeight = 0

        Width = oWindow.Width
        Height = oWindow.Height

        ' Fixed deductions of 1.5 in from the width and 2.4375 in from the height give the frame
        ' area used for models other than "Magnum".
        AddedFrameWidth = Width - 1.5
        AddedFrameHeight = Height - 2.4375

        TotalFrameSqFt = (AddedFrameWidth * AddedFrameHeight / 144)
        TotalSubSashPlusTopBand = 0
        TotalSubSashPlusTopBand = (AddedTopWidth * (AddedTopHeight + AddedBottomHeight) / 144)
        TotalSubSashSqFt = 0
        TotalSubSashSqFt = (oWindow.Width * oWindow.Height) / 144

        Dim PricePer144 As Object
        PricePer144 = " "
        ' Exactly "Single Glazed" selects the "SGL" column; every other glass answer selects "HK".
        If glass = "Single Glazed" Then
            PricePer144 = "SGL"
        Else
            PricePer144 = "HK"
        End If

        price = oWindow.LookupPricingAttr(PricePer144, "131", seriesname, "-", lPrice)
        ' Sash kits take priority over the model test, so a "Magnum" sash kit is still priced on
        ' the full unit area.
        If bSashKit = True Then
            SashKitPrice = price * TotalSubSashSqFt
        Else
            If frameconstruct <> "Magnum" Then
                SashKitPrice = price * TotalFrameSqFt
            Else
                SashKitPrice = price * TotalSubSashPlusTopBand
            End If

        End If

        SashKitPrice = SharedLibrary.MathHelpers.Round(SashKitPrice, 0.1, RoundDirection.roundHalfUp)
        OversizedSashKitPrice = SashKitPrice

    End Function

    ''' <summary>
    ''' Base price for inswing casements comes from a width x height table. For picture units
    ''' (hinging "S"), a picture table is used instead. When the table price exceeds 999990, the
    ''' price is rebuilt from a geometric base charge, a perimeter rate and a square-foot rate.
    ''' Non-standard width and height adds apply only to picture units that are not flagged as
    ''' oversized.
    ''' </summary>
    Private Function OversizedInswingCSBasePrice(ByVal oCommon As VSACommon, ByVal oWindow As Window) As Single


        Dim bIsInswingCasement As Boolean
        Dim bIsInswingFrenchCasement As Boolean
        Dim iGenShape As GeneralShapeTypes
        Dim oWin As Window
        Dim lPrice As Integer
        Dim rc As PricingReturnCodes
        Dim sGlassType As String
        Dim sFrameconstruct As String
        Dim sNrSES As String
        Dim sHinging As String
        Dim sSettings As Object
        Dim bIsLooseFrame As Boolean
        Dim MAT As Single
        Dim BasePrice As Single = 0
        Dim GeoPrice As Single = 0
        Dim SSPrice As Single = 0
        MAT = 0
        Dim TotalInchesPerimeterAsCommon As Object
        Dim SashSquareFeetAsCommon As Object
        Dim bIsCustomWidthUnit As Boolean
        Dim bIsCustomHeightUnit As Boolean
        Dim Width As Single
        Dim Height As Single
        Dim LabelWidth As Single
        Dim PictureBase As Boolean
        Dim isOversizedPicture As Boolean
        Dim MULT As Single
        Dim NonSquareAdd As Single
        Dim CustomHeightAdd As Single
        Dim custompricetype As Boolean
        bIsInswingCasement = CC_IsInswingCasement(oWindow)
        bIsInswingFrenchCasement = CC_IsInswingFrenchCasement(oWindow)
        bIsCustomWidthUnit = CC_IsCustomWidthUnit(oWindow)
        bIsCustomHeightUnit = CC_IsCustomHeightUnit(oWindow)
        iGenShape = SharedLibrary.GetGeneralShape(oWindow.Shape)
        Dim sOperation As String = GetQuestionCurrentBackEndValue(oWindow, "Unit", "Pricing Lookup", False)

        Width = oWindow.Width
        LabelWidth = 0
        Height = oWindow.Height
        ' French casements are priced per sash at half the width; plain inswing casements use the
        ' full width. A unit matching neither keeps LabelWidth 0, so its area is 0 and its
        ' perimeter counts only the height.
        If bIsInswingFrenchCasement = True Then
            LabelWidth = Width / 2
        End If

        If bIsInswingCasement = True Then
            LabelWidth = Width
        End If
        ' Perimeter in feet of one sash. For example, a 60 x 48 French casement gives (30 + 48) x
        ' 2 / 12 = 13 ft, and its area is 30 x 48 / 144 = 10 sq ft.
        TotalInchesPerimeterAsCommon = ((LabelWidth + Height) * 2 / 12)


        SashSquareFeetAsCommon = (LabelWidth * Height / 144)

        oWin = oWindow
        Do While (oWin.ParentWindow) IsNot Nothing
            oWin = oWin.ParentWindow
        Loop

        lPrice = Me.GetPriceBookID(oWindow.LibraryObject)

        sGlassType = GetQuestionCurrentBackEndValue(oWindow, "Glass", "Glass", True)

        sFrameconstruct = GetQuestionCurrentBackEndValue(oWindow, "Unit", "Model", True)
        sNrSES = oWindow.SeriesID
        sHinging = GetQuestionCurrentBackEndValue(oWindow, "Unit", "Hinging", True)

        bIsLooseFrame = CC_IsLooseFrame(oWindow)

        PictureBase = False
        isOversizedPicture = False
        NonSquareAdd = 0
        CustomHeightAdd = 0
        custompricetype = False
        ' Loose-frame units use the "frame only" non-standard table when glazing is insulated.
        If bIsLooseFrame = True Then
            custompricetype = True
        End If

        sSettings = " "
        If sGlassType = "Single Glazed" Then
            sSettings = "SGL"
        Else
            sSettings = "HK"
        End If

        ' From here on the model answer is replaced by the series ID, so the non-standard lookups
        ' below are keyed by series, not by model.
        sFrameconstruct = oWindow.SeriesID

        '************************************Base Price*************************************
        BasePrice = LookupPricingDim("HeritageCSBasePrices1 2017", "0", oWindow.Width, oWindow.Height, rc, lPrice)

        ' Picture hinging replaces the standard table result entirely.
        If sHinging = "S" Then
            BasePrice = LookupPricingDim("HeritageCSPictureBasePrices 2017", "0", oWindow.Width, oWindow.Height, rc, lPrice)
            PictureBase = True
            ' Only an exact 999999 from the picture table flags the unit as oversized, which later
            ' skips the non-standard adds.
            If BasePrice = 999999 Then
                isOversizedPicture = True
            End If
        End If

        ' Geometric rebuild: the shape key joins the series ID and the general shape number with
        ' "||", and every French-casement component is doubled for the second sash.
        If BasePrice > 999990 Then
            Dim sKey As Object = sFrameconstruct & "||" & iGenShape
            Dim sColumn As Object = "Sash Set"
            MAT = LookupPricingAttr("GeometricBaseCharge Non-Vinyl 2017", "0", sKey, sColumn, lPrice)

            If bIsInswingFrenchCasement = True Then
                MAT *= 2
            End If

            ' The perimeter rate is keyed by series ID. It is rounded before doubling, so a French
            ' casement gets twice the rounded single-sash amount.
            GeoPrice = LookupPricingAttr("CS-AW Oversized PF 2017", "0", sNrSES, "", lPrice)
            GeoPrice = GeoPrice * TotalInchesPerimeterAsCommon
            GeoPrice = SharedLibrary.MathHelpers.Round(GeoPrice, 0.1, RoundDirection.roundHalfUp)
            If bIsInswingFrenchCasement = True Then
                GeoPrice *= 2
            End If

            If sSettings = "HK" Then
                SSPrice = LookupPricingAttr("Rect-Geo Square Foot INS Non-Vinyl 2017", "0", sOperation, "", lPrice)
            Else
                SSPrice = LookupPricingAttr("Rect-Geo Square Foot SGL Non-Vinyl 2017", "0", sOperation, "", lPrice)
            End If
            SSPrice *= SashSquareFeetAsCommon
            SSPrice = SharedLibrary.MathHelpers.Round(SSPrice, 0.1, RoundDirection.roundHalfUp)
            If bIsInswingFrenchCasement = True Then
                SSPrice *= 2
            End If

            ' The three components are summed only after each has been rounded and doubled.
            BasePrice = SSPrice + GeoPrice + MAT

            ' Picture units are multiplied by a rate keyed by the "Pricing Lookup" answer, and
            ' only then is the total rounded to the final base.
            If PictureBase = True Or isOversizedPicture = True Then

                MULT = LookupPricingAttr("Inswing CS Oversized Picture Multiplier 2017", "0", sOperation, "", lPrice)
                BasePrice *= MULT

            End If

            BasePrice = SharedLibrary.MathHelpers.Round(BasePrice, 1, RoundDirection.roundHalfUp)

        End If

        '********************************End of Base Price************************************

        If PictureBase = True And isOversizedPicture = False Then

            ' The width add and the height add come from the same table and key. The height add is
            ' nested inside the width test, so a custom-height unit gets it only when it is also
            ' custom width.
            If bIsCustomWidthUnit = True Then


                If sSettings <> "HK" Then
                    NonSquareAdd = LookupPricingAttr("Non-std Height Width CS-AW-PW-CST sgl glass 2017", "0", sFrameconstruct, "", lPrice)
                Else
                    If custompricetype = False Then
                        NonSquareAdd = LookupPricingAttr("Non-std Height Width CS-AW-PW-CST ins glass 2017", "0", sFrameconstruct, "", lPrice)
                    Else
                        If custompricetype = True Then
                            NonSquareAdd = LookupPricingAttr("Non-std Height Width CS-AW-PW-CST frame only 2017", "0", sFrameconstruct, "", lPrice)
                        End If
                    End If
                End If


                If bIsCustomHeightUnit = True Then

                    If sSettings <> "HK" Then
                        CustomHeightAdd = LookupPricingAttr("Non-std Height Width CS-AW-PW-CST sgl glass 2017", "0", sFrameconstruct, "", lPrice)
                    Else
                        If custompricetype = False Then
                            CustomHeightAdd = LookupPricingAttr("Non-std Height Width CS-AW-PW-CST ins glass 2017", "0", sFrameconstruct, "", lPrice)
                        Else
                            If custompricetype = True Then
                                CustomHeightAdd = LookupPricingAttr("Non-std Height Width CS-AW-PW-CST frame only 2017", "0", sFrameconstruct, "", lPrice)
                            End If
                        End If
                    End If

                End If

                ' The adds go onto whichever base was chosen above, table price or geometric
                ' rebuild.
                BasePrice = BasePrice + CustomHeightAdd + NonSquareAdd

                ' PictureBase is already True on this path, so the multiplier always scales the
                ' base plus the adds before the final rounding.
                If PictureBase = True Or isOversizedPicture = True Then


                    MULT = LookupPricingAttr("Inswing CS Oversized Picture Multiplier 2017", "0", sOperation, "", lPrice)
                    BasePrice *= MULT
                    BasePrice = SharedLibrary.MathHelpers.Round(BasePrice, 1, RoundDirection.roundHalfUp)

                End If


            End If
        End If


        OversizedInswingCSBasePrice = BasePrice
    End Function

    ''' <summary>
    ''' Oversize add for Sterling units, priced by class from the top-sash square footage. Top and
    ''' bottom sash subunits skip the whole body and return 0. Match XL transom and studio units
    ''' that are oversized are instead priced per inch of width plus height.
    ''' </summary>
    Private Function OversizedSterlingAdd(ByVal oCommon As VSACommon, ByVal oWindow As Window) As Single


        Dim oWindow2 As Window
        Dim DoubleHung As Boolean
        Dim SingleHung As Boolean
        Dim bDoubleSingleHungStudio As Boolean
        Dim bDoubleSingleHungTransom As Boolean
        Dim bIsDoubleSlider As Boolean
        Dim bIsTopSash As Boolean
        Dim bIsBottomSash As Boolean
        Dim lPrice As Integer
        Dim OversizedAdd As Single
        Dim VentSize As String
        Dim Sterlingtype As String
        Dim SeriesName As String
        Dim SterlingClass As Object
        Dim SterlingHardware As String
        Dim MatProLookup As String
        Dim ADDOperation As String
        Dim SterlingQty As Single
        Dim TotalValue As Double
        Dim SqFtMin As Double
        Dim SterlingModelSelected As Double
        Dim PriceLookup As Single
        Dim SterlingSqFt As Single
        Dim SterlingSashSqFt As Single
        Dim SterlingAdd As Single = 0
        OversizedAdd = 0

        oWindow2 = oWindow
        Do While (oWindow2.ParentWindow) IsNot Nothing
            oWindow2 = oWindow2.ParentWindow
        Loop

        lPrice = Me.GetPriceBookID(oWindow.LibraryObject)

        Sterlingtype = GetQuestionCurrentBackEndValue(oWindow, "Unit", "Model", True)

        'Logic to lookup the SterlingClass 
        SterlingSashSqFt = CSSharedFunctions.CustomValue("CalculateSquareFootBoxsizeTopSash", oCommon, oWindow)

        bIsTopSash = CC_IsSUTop(oWindow)
        bIsBottomSash = CC_IsSUBottom(oWindow)

        SeriesName = oWindow.SeriesName

        ' The empty Then branch leaves the return value at its default of 0 for top and bottom
        ' sash subunits.
        If bIsTopSash = True Or bIsBottomSash = True Then
        Else

            SterlingClass = " "
            ' Class boundaries are inclusive: 13.44 sq ft is class "A", 14 is "B", and anything
            ' above 15.33 is "C".
            If SterlingSashSqFt <= 13.44 Then
                SterlingClass = "A"
            ElseIf SterlingSashSqFt <= 15.33 Then
                SterlingClass = "B"
            Else
                SterlingClass = "C"
            End If


            ' Type checks are made on the top-level unit, except the double-slider check, which
            ' uses the unit itself.
            DoubleHung = CC_IsDoubleHung(oWindow2)
            SingleHung = CC_IsSingleHung(oWindow2)
            bDoubleSingleHungStudio = CC_IsDoubleSingleHungStudio(oWindow2)
            bDoubleSingleHungTransom = CC_IsDoubleSingleHungTransom(oWindow2)
            bIsDoubleSlider = CC_IsDoubleSlider(oWindow)

            VentSize = GetQuestionCurrentBackEndValue(oWindow, "Unit", "Nominal Size", False)

            ' The class add is skipped for any model containing "XL", and for plain "Sterling"
            ' marked "Oversized" in the Ultra or Heritage series.
            If Not (Sterlingtype.Contains("XL")) And Not (Sterlingtype = "Sterling" And VentSize = "Oversized" And (SeriesName = "Ultra Series" Or SeriesName = "Heritage Series")) Then

                OversizedAdd = oWindow.LookupPricingAttr(SterlingClass, "149", "-", "-", lPrice)
                SterlingAdd = OversizedAdd
            End If

            ' Transom and studio Match XL units marked "Oversized" are priced by linear inches.
            ' For example, a 36 x 60 unit gives a quantity of 96 times the rate, and this replaces
            ' any class add.
            If Sterlingtype = "Match XL Sterling Profile" And (bDoubleSingleHungTransom = True Or bDoubleSingleHungStudio = True) And VentSize = "Oversized" Then


                ADDOperation = ""
                SeriesName = ""
                SterlingQty = (oWindow.Width + oWindow.Height)
                PriceLookup = 0
                SterlingSqFt = 0
                Dim MatPriceLookup As Single
                MatPriceLookup = 0
                MatProLookup = ""

                SterlingHardware = GetQuestionCurrentBackEndValue(oWindow, "Hardware-Accessories", "Class 5 Balance", True)
                MatProLookup = "XL Sterling"
                ' The series is forced to "Ultra Series" for the row key whatever the unit's
                ' series is, and the lookup is made on the top-level unit.
                SeriesName = "Ultra Series"

                ADDOperation = "XL-DHS-ADD"

                TotalValue = SterlingQty
                SqFtMin = 3
                SterlingModelSelected = 2

                ' "Match XL Sterling Profile" contains "XL" and the transom/studio test already
                ' passed, so this block always runs once the outer test holds.
                If (bDoubleSingleHungStudio = True Or bDoubleSingleHungTransom = True) And Sterlingtype.Contains("XL") Then

                    MatPriceLookup = 0
                    MatProLookup = "XL STERLING"
                    ADDOperation = "XL-DHS-ADD"

                    MatPriceLookup = oWindow2.LookupPricingAttr(SeriesName, "624", MatProLookup, ADDOperation, lPrice)

                    MatPriceLookup = MatPriceLookup * SterlingQty

                    SterlingAdd = MatPriceLookup

                End If

            End If

            OversizedSterlingAdd = SterlingAdd

        End If

    End Function

    ''' <summary>
    ''' Returns the Sterling double-hung add from a size table, but only for "Sterling", "EP
    ''' Sterling" or pocket windows whose first two artisan sash both fit the size limits. The
    ''' ...BottomSash variables hold sash widths and the ...TopSash variables hold heights. A sash
    ''' missing from the list keeps 9999999 and counts as oversized, so the add needs at least two
    ''' artisan sash.
    ''' </summary>
    Private Function CottageSterlingAdd(ByVal oCommon As VSACommon, ByVal oWindow As Window) As Single


        Dim lPrice As Integer = Me.GetPriceBookID(oWindow.LibraryObject)
        Dim rc As PricingReturnCodes
        CottageSterlingAdd = 0
        Dim Sterlingtype As String
        Dim bPocketWindow, bIsCustomHeightUnit As Boolean
        Dim oWindowList As WindowList
        Sterlingtype = GetQuestionCurrentBackEndValue(oWindow, "Unit", "Model", True)

        bPocketWindow = CC_IsPocketWindow(oWindow)

        bIsCustomHeightUnit = CC_IsCustomHeightUnit(oWindow)

        Dim letter As String = " "
        Dim letter2 As String = " "
        Dim sizeSterDHADDBottomSash As Single = 9999999
        Dim sizeSterDHADDTopSash As Single = 9999999
        Dim sizeSterDHADDBottomSash2 As Single = 9999999
        Dim sizeSterDHADDTopSash2 As Single = 9999999

        oWindowList = oWindow.SubUnits.GetByType(SubUnitTypes.sutArtisanSash)
        If oWindowList.Count > 0 Then
            sizeSterDHADDBottomSash = oWindowList.Item(0).Width
            sizeSterDHADDTopSash = oWindowList.Item(0).Height
        End If
        If oWindowList.Count > 1 Then
            sizeSterDHADDBottomSash2 = oWindowList.Item(1).Width
            sizeSterDHADDTopSash2 = oWindowList.Item(1).Height
        End If

        ' A sash fits if it is at most 40 wide and 36 high, or at most 36 wide and 42 high. For
        ' example, 38 x 40 fails both tests and is oversized.
        If (sizeSterDHADDBottomSash <= 40 And sizeSterDHADDTopSash <= 36) Or (sizeSterDHADDBottomSash <= 36 And sizeSterDHADDTopSash <= 42) Then
        Else
            letter = "Oversized"
        End If

        If bPocketWindow = False Then
            If (sizeSterDHADDBottomSash2 <= 40 And sizeSterDHADDTopSash2 <= 36) Or (sizeSterDHADDBottomSash2 <= 36 And sizeSterDHADDTopSash2 <= 42) Then
            Else
                letter2 = "Oversized"
            End If
        Else
            ' For pocket windows the second sash uses a single box instead: it is oversized if
            ' wider than 36 or higher than 40.
            If sizeSterDHADDBottomSash2 > 36 Or sizeSterDHADDTopSash2 > 40 Then
                letter2 = "Oversized"
            End If
        End If

        ' If either sash is oversized, or the model and pocket tests fail, the function returns
        ' its initial 0.
        If letter <> "Oversized" And letter2 <> "Oversized" Then
            If Sterlingtype = "Sterling" Or Sterlingtype = "EP Sterling" Or bPocketWindow = True Then
                CottageSterlingAdd = LookupPricingDim("SterlingDHAdd 2017", "0", oWindow.Width, oWindow.Height, rc, lPrice)
            End If
        End If

    End Function

    ''' <summary>
    ''' Base price for multi-sash transoms. The unit width is split evenly by the sash count from
    ''' the "Number of Sash in Transom Frame" answer (2, 3 or 4), and the per-sash price is scaled
    ''' back up by that count. Sliding-door transoms, and any table price above 999990, switch to a
    ''' geometric rebuild from base charge, perimeter rate and square-foot rate.
    ''' </summary>
    Private Function OversizedMultiWideTransomPrice(ByVal oCommon As VSACommon, ByVal oWindow As Window) As Single


        Dim oWindow2 As Window
        Dim lPrice As Integer
        Dim rc As PricingReturnCodes
        Dim BasePrice As Single = 0
        Dim GeoPrice As Single = 0
        Dim Width As Single
        Dim TopWidth As Single
        Dim Height As Single

        Dim bIsInswingCasement As Boolean
        Dim bIsInswingFrenchCasement As Boolean

        Dim bIsSlidingDoorTransom As Boolean
        Dim bDoorTransom234Sash1Frame As Boolean
        Dim bDoorTransom34Sash1Frame As Boolean

        Dim SglHnkGlass As String

        Dim iGenShape As GeneralShapeTypes
        Dim SashSquareFeetAsCommon As Object

        Dim TotalInchesPerimeterAsCommon As Object
        Dim frameconstruct As String
        Dim FrameType As String
        Dim SeriesName As String
        Dim sSettings As Object
        Dim SeriesID As String
        Dim sKey As Object
        Dim MAT As Single

        Dim SSPrice As Single = 0


        MAT = 0

        bIsInswingCasement = CC_IsInswingCasement(oWindow)
        bIsInswingFrenchCasement = CC_IsInswingFrenchCasement(oWindow)

        bIsSlidingDoorTransom = CC_IsSlidingDoorTransom(oWindow)
        bDoorTransom234Sash1Frame = CC_DoorTransom234Sash1Frame(oWindow)
        bDoorTransom34Sash1Frame = CC_DoorTransom34Sash1Frame(oWindow)

        Dim sOperation As String = GetQuestionCurrentBackEndValue(oWindow, "Unit", "Pricing Lookup", False)

        Width = oWindow.Width
        TopWidth = 0

        Height = oWindow.Height

        TopWidth = Width / 2

        Dim NumberOfSash As Single
        Dim NumberOfSashInFrameLookup As String
        NumberOfSashInFrameLookup = GetQuestionCurrentBackEndValue(oWindow, "Unit", "Number of Sash in Transom Frame", True)
        NumberOfSash = 0
        If NumberOfSashInFrameLookup = "2 Sash in 1 Frame" Then
            NumberOfSash = 2
        ElseIf NumberOfSashInFrameLookup = "3 Sash in 1 Frame" Then
            NumberOfSash = 3
        ElseIf NumberOfSashInFrameLookup = "4 Sash in 1 Frame" Then
            NumberOfSash = 4
        End If

        ' Per-sash width drives every per-sash quantity. For example, a 96 wide, 24 high, 3-sash
        ' transom gives 32 in, a perimeter of (32 + 24) x 2 / 12 = 9.33 ft and an area of 32 x 24
        ' / 144 = 5.33 sq ft.
        TopWidth = Width / NumberOfSash

        TotalInchesPerimeterAsCommon = ((TopWidth + Height) * 2 / 12)
        SashSquareFeetAsCommon = (TopWidth * Height / 144)

        oWindow2 = oWindow
        Do While (oWindow2.ParentWindow) IsNot Nothing
            oWindow2 = oWindow2.ParentWindow
        Loop

        lPrice = Me.GetPriceBookID(oWindow.LibraryObject)

        SglHnkGlass = GetQuestionCurrentBackEndValue(oWindow, "Glass", "Glass", True)

        frameconstruct = GetQuestionCurrentBackEndValue(oWindow, "Unit", "Model", True)
        FrameType = GetQuestionCurrentBackEndValue(oWindow, "Unit", "Frame Type", True)

        SeriesName = oWindow.SeriesName
        SeriesID = oWindow.SeriesID

        ' The shape comes from the top-level unit, not the transom itself.
        iGenShape = SharedLibrary.GetGeneralShape(oWindow2.Shape)

        sSettings = " "

        'Define BasePrice
        If SeriesName = "Heritage Series" Then
            ' The series name chooses the table, and it is read at the per-sash width. A series
            ' other than Heritage, Classic or Ultra leaves BasePrice at 0.
            BasePrice = LookupPricingDim("HeritageXD TransomBasePrices 2017", "0", TopWidth, oWindow.Height, rc, lPrice)
        ElseIf SeriesName = "Classic Series" Then
            BasePrice = LookupPricingDim("ClassicXD TransomBasePrices 2017", "0", TopWidth, oWindow.Height, rc, lPrice)
        ElseIf SeriesName = "Ultra Series" Then
            BasePrice = LookupPricingDim("UltraXD TransomBasePrices 2017", "0", TopWidth, oWindow.Height, rc, lPrice)
        End If

        ' The scaled table price is the test value below, so a per-sash price above 999990 /
        ' NumberOfSash already triggers the geometric path.
        BasePrice *= NumberOfSash

        If BasePrice > 999990 Or bIsSlidingDoorTransom = True Then

            sKey = SeriesID & "||" & iGenShape
            ' Unlike the inswing casement, these lookups use the "Frame Type" answer as the column
            ' and key by series ID.
            MAT = LookupPricingAttr("GeometricBaseCharge Non-Vinyl 2017", "0", sKey, FrameType, lPrice)

            GeoPrice = LookupPricingAttr("Geometric PF Non-Vinyl 2017", "0", SeriesID, FrameType, lPrice)
            GeoPrice = GeoPrice * TotalInchesPerimeterAsCommon
            GeoPrice = SharedLibrary.MathHelpers.Round(GeoPrice, 0.1, RoundDirection.roundHalfUp)

            If SglHnkGlass = "Single Glazed" Then
                sSettings = "SGL"
            Else
                sSettings = "HK"
            End If

            If sSettings = "HK" Then
                SSPrice = LookupPricingAttr("Rect-Geo Square Foot INS Non-Vinyl 2017", "0", sOperation, "", lPrice)
            Else
                SSPrice = LookupPricingAttr("Rect-Geo Square Foot SGL Non-Vinyl 2017", "0", sOperation, "", lPrice)
            End If
            SSPrice *= SashSquareFeetAsCommon
            SSPrice = SharedLibrary.MathHelpers.Round(SSPrice, 0.1, RoundDirection.roundHalfUp)

            ' This sum covers one sash, and it is rounded before the sash-count scaling below.
            BasePrice = SSPrice + GeoPrice + MAT
            BasePrice = SharedLibrary.MathHelpers.Round(BasePrice, 1, RoundDirection.roundHalfUp)


            If bIsSlidingDoorTransom = True Then
                If NumberOfSashInFrameLookup = "2 Sash in 1 Frame" Then
                    BasePrice *= 2
                ElseIf NumberOfSashInFrameLookup = "3 Sash in 1 Frame" Then
                    BasePrice *= 3
                ElseIf NumberOfSashInFrameLookup = "4 Sash in 1 Frame" Then
                    BasePrice *= 4
                End If
            Else
                ' The geometric price is for one sash. Sliding door transoms multiply it by the
                ' sash count, as do all others.
                BasePrice *= NumberOfSash
            End If

        End If

        ' Without the geometric path, the result is the table price times the sash count.
        OversizedMultiWideTransomPrice = BasePrice

    End Function

End Class
