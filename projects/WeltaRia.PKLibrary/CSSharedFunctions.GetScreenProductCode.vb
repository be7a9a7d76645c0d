' Works out the screen product code for a configured window or door. It turns the configuration
' answers into a lookup key and two qualifiers, SH and SASH, then resolves them through
' CommonConstants.PK_LookupAttribute with the fixed argument "231". It first reads unit, hardware
' and colour answers and a set of CC_ product-family predicates. For a stand-alone component-parts
' screen it then re-derives most of them from the "Component Parts" answers. The key is built as
' series-product-model with optional suffixes, and SH and SASH are shaped by a long run of rules
' in which a later rule overwrites an earlier one, so block order decides the result. WhichScreen
' separates the first screen ("Screen") from the second ("Screen2") on units that take two.
Imports System.Math
Imports VB = Microsoft.VisualBasic
Imports WeltaRia
Partial Public Class CSSharedFunctions

    Inherits VSAPKLibrary
    '##ModelId=3DE488950319
    Public Shared Function GetScreenProductCode(ByVal oCommon As VSACommon, ByVal oWindow As WeltaRia.Window, ByVal WhichScreen As String) As String

        ' SH and SASH stay "-" unless some rule below assigns them, so the lookup receives "-" for
        ' any qualifier that no rule matched.
        Dim PartNumberLookup As String = "-"
        Dim SASH As String = "-"
        Dim SH As String = "-"
        Dim ScreenProductCode As String = "-"
        ' ProductType and SCREENType start from the window's product type and series name. Either
        ' may be replaced later, by the selected product name, by the component-parts answers or
        ' by the Forgent remapping, before they form the key.
        Dim ProductType As String = oWindow.ProductType.ToString
        Dim SCREENType As String = oWindow.SeriesName.ToString
        Dim ScreenHardware As String
        Dim ScreenColor As String

        ' ApplyScreen144 is cleared only for a stand-alone Garden-Aire (Pre-107) screen. That
        ' stops such a Classic Series sliding door from getting the "199" qualifier later.
        Dim ApplyScreen144 As Boolean
        Dim ComponentPartScreenHardware144 As String
        Dim NumberOfPanelsWide As String
        Dim DoorPanelsWide As String
        Dim IsHeritage As Boolean

        Dim Is4500 As Boolean
        Dim IsClassic As Boolean
        Dim IsSingleSlider As Boolean
        Dim IsSingleSliding As Boolean
        Dim IsDoubleSliding As Boolean
        Dim IsTripleSliding As Boolean
        Dim IsQuadSliding As Boolean
        Dim IsPictureSlider As Boolean
        Dim IsExteriorDoor As Boolean
        Dim IsLatitude As Boolean 'M03...
        Dim IsSlidingDoor As Boolean
        Dim IsUltra As Boolean
        Dim IsCasement As Boolean 'M01...
        Dim IsInswingCasement As Boolean
        Dim IsInswingFrenchCasement As Boolean
        Dim IsFoldingDoorOrWindow As Boolean
        Dim IsFlangedThreeSides As Boolean
        Dim ComponentPartProduct As String
        Dim PlungerPinLocation As String
        Dim IsStandAloneComponentPartsScreen As Boolean
        Dim StandAloneSpringScreen As String
        Dim UnitModel As String
        Dim UnitFrameVintage As String
        Dim UnitHinging As String
        Dim ComponentUnitHinging As String
        Dim UltraScreen As String
        Dim HalfScreenHardware As String
        Dim ReverseOperation As String
        Dim UnitModel144 As String
        Dim SelectedProductName As String

        Dim IsOnDevServer As Boolean

        'Read Common Operation Hardware for ALL    ---------------------------------------------------------------------------
        UnitModel = GetQuestionCurrentBackEndValue(oWindow, "Unit", "Model", True)
        UnitFrameVintage = GetQuestionCurrentBackEndValue(oWindow, "Unit", "Vintage", True)
        UnitHinging = GetQuestionCurrentBackEndValue(oWindow, "Unit", "Hinging", True)
        ReverseOperation = GetQuestionCurrentBackEndValue(oWindow, "Unit", "Reverse Operation", True) 'M04.09.03
        ScreenHardware = GetQuestionCurrentBackEndValue(oWindow, "Hardware-Accessories", "Screen", True)
        ScreenColor = GetQuestionCurrentBackEndValue(oWindow, "Species-Finish-Color", "Screen Color", True)

        UltraScreen = GetQuestionCurrentBackEndValue(oWindow, "Hardware-Accessories", "Ultra Screen", True)
        HalfScreenHardware = GetQuestionCurrentBackEndValue(oWindow, "Hardware-Accessories", "#144 Screen", True)
        SelectedProductName = CustomString("ReturnWindowProductName", , oWindow)

        ' UnitModel144 is only consulted for an exterior door with plain "Screen" hardware and
        ' "SDLT" hinging, where it picks "Inswing" or "Outswing".
        UnitModel144 = GetQuestionCurrentBackEndValue(oWindow, "Unit", "Operation", True)

        IsHeritage = CC_IsHeritage(oWindow) 'M02
        IsClassic = CC_IsClassic(oWindow)
        IsUltra = CC_IsUltra(oWindow)
        IsLatitude = CC_IsLatitude(oWindow) 'M03
        Is4500 = CC_Is4500(oWindow) 'M03
        IsSingleSlider = CC_IsSingleSlider(oWindow)
        IsSingleSliding = CC_IsSingleSliding(oWindow)
        IsDoubleSliding = CC_IsDoubleSliding(oWindow)
        IsTripleSliding = CC_IsTripleSliding(oWindow)
        IsQuadSliding = CC_IsQuadSliding(oWindow)
        IsPictureSlider = CC_IsPictureSlider(oWindow)
        IsExteriorDoor = CC_IsExteriorDoor(oWindow)
        IsSlidingDoor = CC_IsSlidingDoor(oWindow)
        IsCasement = CC_IsCasement(oWindow) 'M01...
        IsInswingCasement = CC_IsInswingCasement(oWindow)
        IsInswingFrenchCasement = CC_IsInswingFrenchCasement(oWindow)
        IsFoldingDoorOrWindow = CC_IsFoldingDoorOrWindow(oWindow)
        ' This tests the Vintage answer directly, so resetting UnitFrameVintage to "Pre-#107" for
        ' a stand-alone screen does not change this flag.
        IsFlangedThreeSides = (GetQuestionCurrentBackEndValue(oWindow, "Unit", "Vintage", True) = "Flanged 3 Sides")
        IsOnDevServer = CC_IsUserOnDevServer(oWindow)
        ApplyScreen144 = True

        ' A stile-and-rail door whose selected product name ends in "SlidingDoor" is keyed by that
        ' product name instead. A "Picture Sliders" selection is keyed as "PictureSlider".
        If SelectedProductName.EndsWith("SlidingDoor") And ProductType.EndsWith("StileAndRailDoor") Then
            ProductType = SelectedProductName
        ElseIf SelectedProductName = "Picture Sliders" Then
            ProductType = "PictureSlider"
        End If

        ComponentPartProduct = GetQuestionCurrentBackEndValue(oWindow, "Component Parts", "Component Product", True)
        PlungerPinLocation = GetQuestionCurrentBackEndValue(oWindow, "Component Parts", "Plunger/Pin Location", True)

        IsStandAloneComponentPartsScreen = CC_IsStandAloneComponentPartsScreen(oWindow)
        StandAloneSpringScreen = GetQuestionCurrentBackEndValue(oWindow, "Component Parts", "Spring Screen", True)

        ' For a screen sold on its own, the component-parts answers describe the unit it fits.
        ' Product type, series, model, hinging and hardware are therefore re-derived from them,
        ' mostly by substring tests on the component product text.
        If IsStandAloneComponentPartsScreen Then

            ProductType = ComponentPartProduct

            SCREENType = GetQuestionCurrentBackEndValue(oWindow, "Component Parts", "Component Series", True)
            UnitModel = GetQuestionCurrentBackEndValue(oWindow, "Component Parts", "Model", True)

            ' Pre-107 Garden-Aire screens take the "Pre-#107" vintage, which later keeps them out
            ' of the over-68 sliding-door SASH rule.
            If UnitModel.Contains("Garden-Aire (Pre-107)") Then
                ApplyScreen144 = False
                UnitFrameVintage = "Pre-#107"
            End If

            ' A double or quad sliding window with no model answer is keyed as "Traditional". That
            ' also sends it into the Traditional branch of the SH rules below.
            If ComponentPartProduct.StartsWith("Double Sliding Window") Then
                ProductType = "DoubleSlider"
                If UnitModel = "" Then UnitModel = "Traditional"
            End If

            'M04.09.03...  If Quad Sliding Window Component Part.....
            If ComponentPartProduct.StartsWith("Quad Sliding Window") Then
                ProductType = "QuadSlider"
                If UnitModel = "" Then UnitModel = "Traditional"
            End If

            UnitHinging = GetQuestionCurrentBackEndValue(oWindow, "Component Parts", "Screen Operation/Hinging", True)
            ScreenHardware = GetQuestionCurrentBackEndValue(oWindow, "Hardware-Accessories", "Screen", True)
            ' A screen type named in the component product text overrides the Screen hardware
            ' answer. If none of the three phrases appears, the answer read above stays.
            If ComponentPartProduct.Contains("Full Screen") Then
                ScreenHardware = "Full Screen"
            ElseIf ComponentPartProduct.Contains("Half Screen") Then
                ScreenHardware = "Half Screen"
            ElseIf ComponentPartProduct.Contains("Wrap Screen") Then
                ScreenHardware = "Wrap Screen"
            End If

            'Read #711 Sreen Attributes
            ComponentPartScreenHardware144 = GetQuestionCurrentBackEndValue(oWindow, "Component Parts", "Screen #711", True)
            UnitModel144 = GetQuestionCurrentBackEndValue(oWindow, "Component Parts", "Unit Operation", True)

            'Heritage Casement Screen
            If SCREENType.Contains("Heritage") Then IsHeritage = True
            'Classic Casement Screen
            If SCREENType.Contains("Classic") Then IsClassic = True
            'Ultra Casement Screen
            If SCREENType.Contains("Ultra") Then IsUltra = True
            'M03.27.06...
            If SCREENType.Contains("Latitude") Then IsLatitude = True
            'TEUTONIC
            If SCREENType.Contains("Teutonic") Then Is4500 = True
            '----------------------------------------------------------------------------------------------------------------------------------------
            If ComponentPartProduct.Contains("Single Slider") Then IsSingleSlider = True
            If ComponentPartProduct.Contains("Single Sliding") Then IsSingleSliding = True
            If ComponentPartProduct.Contains("Double Sliding") Then IsDoubleSliding = True
            ' Triple and quad flags also need a model containing "916" or an Ultra series. Other
            ' triple or quad component products keep whatever the window predicate set.
            If ComponentPartProduct.Contains("Triple Sliding") And (UnitModel.Contains("916") Or SCREENType.Contains("Ultra")) Then IsTripleSliding = True
            If ComponentPartProduct.Contains("Quad Sliding") And (UnitModel.Contains("916") Or SCREENType.Contains("Ultra")) Then IsQuadSliding = True
            If ComponentPartProduct.Contains("Picture Slider") Then IsPictureSlider = True
            If ComponentPartProduct.Contains("Exterior Door") Then IsExteriorDoor = True

            If ComponentPartProduct.Contains("Sliding Door") Then IsSlidingDoor = True
            '----------------------------------------------------------------------------------------------------------------------------------------
            If ComponentPartProduct.Contains("Casement") And Not ComponentPartProduct.Contains("Inswing") Then IsCasement = True 'M01
            If ComponentPartProduct.Contains("Inswing Casement") Then
                IsInswingCasement = True
                ProductType = "Casement"
            End If
            If ComponentPartProduct.Contains("Inswing French Casement") Then
                IsInswingFrenchCasement = True
                ProductType = "FrenchCasement"
            End If
            '----------------------------------------------------------------------------------------------------------------------------------------

            If IsSingleSliding Then
                ComponentUnitHinging = GetQuestionCurrentBackEndValue(oWindow, "Component Parts", "Unit Hinging", True)
                If ComponentUnitHinging = "Active - Fixed" Then
                    UnitHinging = "AF"
                Else
                    UnitHinging = "FA"
                End If
            End If

            ' A pocket window is keyed as double hung unless a later branch of the chain below
            ' matches its product text.
            If ComponentPartProduct.Contains("Pocket Window") Then ProductType = "DoubleHung"
            '------------------------------------------------------------------------------------------------------------
            If Not SCREENType.Contains("Forgent") And (ProductType.Contains("Casement") Or ProductType.Contains("Awning")) Then 'M01
                ' The French exclusion is needed because "French Casement Crank Out" also contains
                ' "Casement Crank Out".
                If ComponentPartProduct.Contains("Casement Crank Out") And Not ComponentPartProduct.Contains("French Casement Crank Out") Then
                    ProductType = "Casement"
                    UnitModel = "Crank Out"

                ElseIf ComponentPartProduct.Contains("French Casement Crank Out") Then
                    ProductType = "FrenchCasement"
                    UnitModel = "Crank Out"

                ElseIf ComponentPartProduct.Contains("French Casement Push Out") Then
                    ProductType = "FrenchCasement"
                    UnitModel = "Push Out"
                    ' Setting the spring screen to "No-FC" keeps the plunger qualifier below from
                    ' being applied to French push-out screens.
                    StandAloneSpringScreen = "No-FC"
                    'M13.273
                    SH = "-"
                ElseIf ComponentPartProduct.Contains("Awning Crank Out") Then
                    ProductType = "Awning"
                    UnitModel = "Crank Out"

                ElseIf ComponentPartProduct.Contains("Casement Push Out") Then
                    ' This branch is reached only after the French push-out test fails, since
                    ' "French Casement Push Out" also contains "Casement Push Out".
                    ProductType = "Casement"
                    UnitModel = "Push Out"

                ElseIf ComponentPartProduct.Contains("Awning Push Out") Then
                    ProductType = "Awning"
                    UnitModel = "Push Out"

                End If
                '------------------------------------------------------------------------------------------------------------------------------

                If Not (StandAloneSpringScreen = "Yes") And Not (StandAloneSpringScreen = "No-FC") And Not (ScreenHardware = "Swinging Screen") And Not (IsInswingCasement Or IsInswingFrenchCasement) Then
                    ' SH becomes "Plunger" unless the screen is a spring screen, a French
                    ' push-out, swinging hardware or an inswing casement. The Tab rule further
                    ' down can still replace it.
                    SH = "Plunger"
                End If
                '---------------------------------------------------------------------------------------------------------------------------------------

                'Only CASEMENT and AWNING Screen 
            ElseIf SCREENType.Contains("Forgent") And (ProductType.Contains("Casement") Or ProductType.Contains("Awning")) Then
                ' Forgent casements and awnings only have their product type normalised; their
                ' model answer is kept as read.
                If ComponentPartProduct.Contains("Casement Crank Out") Then
                    ProductType = "Casement"

                ElseIf ComponentPartProduct.Contains("Awning Crank Out") Then
                    ProductType = "Awning"

                ElseIf ComponentPartProduct.Contains("Casement Push Out") Then
                    ProductType = "Casement"

                ElseIf ComponentPartProduct.Contains("Awning Push Out") Then
                    ProductType = "Awning"

                End If
            ElseIf ComponentPartProduct.Contains("Double Hung") Then
                ProductType = "DoubleHung"

            ElseIf ComponentPartProduct.Contains("Single Hung") Then
                ProductType = "SingleHung"

            ElseIf ComponentPartProduct.Contains("Single Sliding") Or ComponentPartProduct.Contains("Sliding Window") And SCREENType.Contains("Forgent") Then 'M04...
                ' In VB, And binds tighter than Or. This branch therefore takes any "Single
                ' Sliding" product, or a "Sliding Window" product only when the series is Forgent.
                ProductType = "SingleSlider"

            ElseIf ComponentPartProduct.Contains("Double Slider") Then
                ProductType = "DoubleSlider"

            ElseIf ComponentPartProduct.Contains("DoubleSliding") Then
                ' This matches only the text "DoubleSliding" written without a space.
                ProductType = "Double Sliding"

            ElseIf ComponentPartProduct.Contains("Triple Sliding") Then
                ProductType = "TripleSlider"
                If UnitModel = "" Then UnitModel = "Traditional"

                'CLASSIC STAR STRIP AND EXTERIOR DOOR SLIDING STAR STRIP
            ElseIf ComponentPartProduct.Contains("Sliding Door") Or ComponentPartProduct.Contains("Exterior Door Sliding") Then

                ' Sliding door screens are keyed by panel count. An empty count defaults to 2,
                ' giving DoubleSlidingDoor, and counts other than 2, 3 or 4 leave the type as
                ' "SlidingDoor".
                ProductType = "SlidingDoor"
                NumberOfPanelsWide = GetQuestionCurrentBackEndValue(oWindow, "Component Parts", "Number of Panels Wide", True)
                If NumberOfPanelsWide = "" Then
                    NumberOfPanelsWide = "2"
                    ' An exterior sliding door screen with no panel answer and no model falls back
                    ' to the Garden-Aire model for the key.
                    If ComponentPartProduct.Contains("Exterior Door Sliding") And UnitModel = "" Then UnitModel = "Garden-Aire"
                End If
                ' Forgent sliding doors take the Glastra complementary model, which the remapping
                ' after this block turns into a Teutonic Series key.
                If SCREENType.Contains("Forgent") Then UnitModel = "Complementary Forgent - Glastra"

                If NumberOfPanelsWide = "2" Then
                    PartNumberLookup = "DoubleSlidingDoor"
                    ProductType = "DoubleSlidingDoor"

                End If


                If NumberOfPanelsWide = "3" Then
                    PartNumberLookup = "TripleSlidingDoor"
                    ProductType = "TripleSlidingDoor"

                End If

                If NumberOfPanelsWide = "4" Then
                    PartNumberLookup = "QuadSlidingDoor"
                    ProductType = "QuadSlidingDoor"

                End If
                ' VistaLuxe sliding doors are keyed with the Ultra model, overriding any model set
                ' above.
                If SCREENType.Contains("VistaLuxe") Then UnitModel = "Ultra"

                'CLASSIC STARSTRIP
            ElseIf ComponentPartProduct.Contains("Swinging Door") Or ComponentPartProduct.Contains("Exterior Door") Then
                ' Swinging and exterior door screens are keyed by panel count plus a series
                ' suffix. For example, 3 panels in a Heritage series give
                ' "TripleStileAndRailDoor-Heritage". Any series not named here, other than
                ' Forgent, gets "-Ultra".
                ProductType = "StileAndRailDoor"
                DoorPanelsWide = GetQuestionCurrentBackEndValue(oWindow, "Component Parts", "Number of Panels Wide", True)
                If DoorPanelsWide = "2" Then
                    PartNumberLookup = "DoubleStileAndRailDoor"
                    ProductType = "DoubleStileAndRailDoor"
                End If
                If DoorPanelsWide = "3" Then
                    PartNumberLookup = "TripleStileAndRailDoor"
                    ProductType = "TripleStileAndRailDoor"
                End If
                If DoorPanelsWide = "4" Then
                    PartNumberLookup = "QuadStileAndRailDoor"
                    ProductType = "QuadStileAndRailDoor"
                End If
                If SCREENType.Contains("Classic") Then
                    ProductType = ProductType & "-Traditional"
                ElseIf SCREENType.Contains("Heritage") Then
                    ProductType = ProductType & "-Heritage"
                ElseIf SCREENType.Contains("VistaLuxe") Then
                    ProductType = ProductType & "-VistaLuxe"

                ElseIf SCREENType.Contains("Forgent") Then 'M04 Default to Wood
                    ' Forgent doors keep the unsuffixed product type and take the Wood
                    ' complementary model, which the remapping below turns into an Ultra Series
                    ' key.
                    UnitModel = "Complementary Forgent - Wood"
                Else
                    ProductType = ProductType & "-Ultra"

                End If

                ' 1. Tilt Turn Window
            ElseIf ComponentPartProduct.Contains("Tilt Turn") Then
                ProductType = "TiltTurnWindow-Magnum"

            End If

        End If

        '-------------------------------------------------------------------------------------------------------------------

        'M13.277...
        If SCREENType = "Forgent Series" And ProductType.Contains("SlidingDoor") And UnitModel = "Complementary Forgent - Glastra" Then
            ' Forgent units keyed with a complementary model are looked up under another series.
            ' Glastra sliding doors go under Teutonic Series, and Wood sliding or stile-and-rail
            ' doors go under Ultra Series. This must run before the key is built.
            SCREENType = "Teutonic Series"

        ElseIf SCREENType = "Forgent Series" And (ProductType.Contains("SlidingDoor") Or ProductType.Contains("StileAndRailDoor")) And UnitModel = "Complementary Forgent - Wood" Then
            SCREENType = "Ultra Series"

        End If

        ' The key is series-product-model. For example, "Classic Series", "Casement" and "Crank
        ' Out" give "Classic Series-Casement-Crank Out". With an empty model the key is
        ' series-product, and only then do inswing casements get "-Inswing".
        If UnitModel <> "" Then
            PartNumberLookup = SCREENType & "-" & ProductType & "-" & UnitModel
        Else
            PartNumberLookup = SCREENType & "-" & ProductType
            If IsInswingCasement Or IsInswingFrenchCasement Then PartNumberLookup = PartNumberLookup & "-Inswing"
        End If

        ' Full screens on units with a screen-channel nosing, or with the post-11/17 plunger
        ' locations, use a separate "-#1117" key.
        If (CC_IsDHNosingWithScreenChannel(oWindow) Or PlungerPinLocation = "Post 11/17 Plunger Locations") And (ScreenHardware = "Full Screen") Then
            PartNumberLookup = PartNumberLookup & "-#1117"
        End If

        ' This first SH rule works by sliding family, and only the first matching branch runs.
        ' Non-sliding units, and Traditional sliding models, take "Full Screen" or "Half Screen"
        ' as SH, while other sliders get a hand. A Traditional single slider with a full screen
        ' therefore gets "Full Screen", not a hand.
        If Not (IsSingleSliding Or IsDoubleSliding Or IsTripleSliding Or IsQuadSliding) Then
            If ScreenHardware = "Full Screen" Or ScreenHardware = "Half Screen" Then
                SH = ScreenHardware
            End If

        ElseIf UnitModel = "Traditional" And (ScreenHardware = "Full Screen" Or ScreenHardware = "Half Screen") Then
            SH = ScreenHardware

        ElseIf IsSingleSliding Then
            ' Hinging "AF" gives "Right"; any other value, including the "FA" set for component
            ' screens, gives "Left".
            If UnitHinging = "AF" Then
                SH = "Right"
            Else
                SH = "Left"
            End If

        ElseIf IsTripleSliding Then
            ' The first triple-slider screen is left; any other WhichScreen value gives right.
            If WhichScreen = "Screen" Then
                SH = "Left"
            Else
                SH = "Right"
            End If

        ElseIf IsQuadSliding Then
            ' Quad sliders with "ASSA" hinging get a hand only with half screens, split by
            ' WhichScreen; other hardware keeps the earlier SH. Every other hinging gets "Left".
            If UnitHinging = "ASSA" Then
                If ScreenHardware = "Half Screen" Then
                    If WhichScreen = "Screen" Then
                        SH = "Left"
                    Else
                        SH = "Right"
                    End If
                End If
            Else
                SH = "Left"
            End If
        End If
        'M03
        If IsExteriorDoor Then 'Exterior Door
            ' When the Screen Operation answer is empty, hinging "R" maps to "Hinged Left" and "L"
            ' to "Hinged Right". A hinged value becomes SH; otherwise "SDLT" hinging gives
            ' "Swinging" and anything else gives "French".
            If ScreenHardware = "Swinging Screen" Or ComponentPartProduct.Contains("Exterior Door Swinging Screen") Then
                Dim ScrnOper As String = GetQuestionCurrentBackEndValue(oWindow, "Hardware-Accessories", "Screen Operation", True)
                If ScrnOper = "" Then
                    If UnitHinging = "R" Then ScrnOper = "Hinged Left"
                    If UnitHinging = "L" Then ScrnOper = "Hinged Right"
                End If
                If ScrnOper = "Hinged Left" Or ScrnOper = "Hinged Right" Then
                    SH = ScrnOper
                ElseIf UnitHinging = "SDLT" Then
                    SH = "Swinging"
                Else
                    SH = "French"
                End If
            ElseIf ScreenHardware.Contains("Sliding Screen") Or ComponentPartProduct.Contains("Exterior Door Sliding Screen") Then
                ' Non-Teutonic sliding screens take SH "Ultra" when the Ultra Screen answer is
                ' "Yes", otherwise "144". Teutonic units leave SH unchanged.
                If Not SCREENType.Contains("Teutonic") Then  'Teutonic Unit does not have Ultra Screen Option
                    If UltraScreen = "Yes" Then
                        SH = "Ultra"
                    Else
                        SH = "144"
                    End If
                End If
                ' Because And binds tighter than Or, this runs for over-68 screens whose vintage
                ' is not "Pre-#217", or for any stand-alone Teutonic screen. The over-68 check is
                ' evaluated in every case, since VB's And and Or do not short-circuit.
                If CC_IsOver68SlidingScreen(oWindow) And Not (UnitFrameVintage = "Pre-#217") Or SCREENType.Contains("Teutonic") And IsStandAloneComponentPartsScreen Then
                    Select Case UnitHinging
                        Case "AL", "ASL", "ASR", "SASR",
                                 "AASL", "ASSL", "ASSR", "SAAL", "AASSL", "ASSSL", "ASSSR", "SSAAL", "SSASL", "SSASR", "Right to Left OSV"
                            ' These hinging codes put the screen on the right. The two codes in
                            ' the next case split the hand by WhichScreen instead.
                            SASH = "Right"

                        Case "ASSALR", "ASSARL"


                            If WhichScreen = "Screen" Then
                                SASH = "Left"
                            Else
                                SASH = "Right"

                            End If


                        Case "AR", "SAL", "SAR", "AASR",
                                 "SSAL", "SSAR", "SAAR", "AASSR", "SSSAL", "SSSAR", "SSAAR", "SASL", "SASSL", "SASSR", "Left to Right OSV"
                            SASH = "Left"

                        ' SAASL and SAASR depend on hardware. A single sliding screen gets one
                        ' hand, a double sliding screen is split by WhichScreen, and any other
                        ' hardware leaves SASH as "-".
                        Case "SAASL"
                            If ScreenHardware = "Sliding Screen" Then
                                SASH = "Right"
                            ElseIf ScreenHardware = "Double Sliding Screen" Then
                                If WhichScreen = "Screen" Then
                                    SASH = "Left"
                                Else
                                    SASH = "Right"
                                End If
                            End If


                        Case "SAASR"
                            If ScreenHardware = "Sliding Screen" Then
                                SASH = "Left"
                            ElseIf ScreenHardware = "Double Sliding Screen" Then
                                If WhichScreen = "Screen" Then
                                    SASH = "Right"
                                Else
                                    SASH = "Left"
                                End If
                            End If

                    End Select 'Exterior Door Sliding Hinging
                ElseIf UnitHinging = "SAASL" Then
                    ' Outside the over-68 rule, SAASL and SAASR screens first get a centre mark.
                    ' That mark only survives when the astragal suffix is added below.
                    If ScreenHardware = "Sliding Screen" Then
                        SASH = "CenterRight"
                    ElseIf ScreenHardware = "Double Sliding Screen" And WhichScreen = "Screen2" Then
                        SASH = "CenterRight"
                    End If
                ElseIf UnitHinging = "SAASR" Then
                    If ScreenHardware = "Sliding Screen" Then
                        SASH = "CenterLeft"
                    ElseIf ScreenHardware = "Double Sliding Screen" And WhichScreen = "Screen2" Then
                        SASH = "CenterLeft"
                    End If
                End If
                ' Second screens of a double sliding SAASL or SAASR door get "W/Astragal"
                ' appended. "CenterRight" becomes "CenterRightW/Astragal", or "Right" becomes
                ' "RightW/Astragal" under the over-68 rule. A bare centre mark is reset to "-".
                If (ScreenHardware = "Double Sliding Screen") And ((UnitHinging = "SAASL" And WhichScreen = "Screen2") Or (UnitHinging = "SAASR" And WhichScreen = "Screen2")) Then
                    SASH = SASH & "W/Astragal"
                ElseIf SASH = "CenterLeft" Or SASH = "CenterRight" Then
                    SASH = "-"
                End If
            ElseIf ScreenHardware = "Screen" And UnitHinging = "SDLT" Then
                ' Plain screen hardware with SDLT hinging takes SH from the unit operation; any
                ' other operation leaves SH unchanged.
                If UnitModel144 = "Inswing" Then
                    SH = "Inswing"
                ElseIf UnitModel144 = "Outswing" Then
                    SH = "Outswing"
                End If
            End If
        End If


        ' Because And binds tighter than Or, the Tab rules apply to Heritage, Classic or Ultra
        ' casements, awnings and French casements, and separately to any stand-alone spring
        ' screen. A wrap screen, the listed colours, or a colour containing "Custom" replace SH,
        ' including "Plunger", with "Tab".
        If (ProductType = "Casement" _
            Or ProductType = "Awning" _
            Or ProductType = "FrenchCasement") _
            And (IsHeritage _
            Or IsClassic _
            Or IsUltra) _
            Or IsStandAloneComponentPartsScreen And StandAloneSpringScreen = "Yes" Then
            If ScreenHardware.Contains("Wrap Screen") Then
                SH = "Tab"
            End If
            If ScreenColor = "Brass" _
                Or ScreenColor = "Dark Bronze" _
                Or ScreenColor = "Clear" _
                    Or ScreenColor.Contains("Custom") Then
                SH = "Tab"
            End If
        End If
        ' This needs an exact ProductType of "TiltTurnWindow". The tilt-turn and turn-only values
        ' also need Is4500, and any other hinging leaves SH unchanged.
        If ProductType = "TiltTurnWindow" Then

            If UnitHinging = "VH" Then
                SH = "Hopper"
            ElseIf UnitHinging.Contains("TN") And Is4500 Then 'M02
                SH = "TiltTurn"
            ElseIf (UnitHinging = "IL" Or UnitHinging = "IR") And Is4500 Then 'M02
                SH = "Turn Only"
            End If

        End If
        'M02... Center Left and Center Right screen for Quad
        If ProductType = "QuadSlidingDoor" And WhichScreen = "Screen2" Then SH = "W/Astragal"

        ' Folding doors and windows override every SH set so far with "Ultra", though the slider,
        ' Latitude, sliding-door and Viewport rules below can still replace it.
        If IsFoldingDoorOrWindow Then SH = "Ultra"

        ' Triple sliders, picture sliders and half-screen quad sliders outside the Traditional
        ' model take one hand per screen: "Screen" is left and "Screen2" is right.
        If WhichScreen = "Screen" And (ProductType = "TripleSlider" Or IsPictureSlider Or (ProductType = "QuadSlider" And ScreenHardware = "Half Screen")) And Not (UnitModel = "Traditional") Then
            SH = "Left"

        ElseIf WhichScreen = "Screen2" And (ProductType = "TripleSlider" Or IsPictureSlider Or (ProductType = "QuadSlider" And ScreenHardware = "Half Screen")) And Not (UnitModel = "Traditional") Then
            SH = "Right"
        End If

        'Retractable Screen for Triple Sliding Window only
        If IsStandAloneComponentPartsScreen And ProductType = "TripleSlider" Then
            ' Stand-alone triple-slider screens then follow AFA-L or AFA-R hinging, overriding the
            ' per-screen hand above.
            If UnitHinging = "AFA-L" Then
                SH = "Left"

            ElseIf UnitHinging = "AFA-R" Then
                SH = "Right"

            End If
        End If

        ' Latitude single sliders are handed by Reverse Operation. Exactly "No" gives "Left";
        ' anything else, including empty, gives "Right".
        If IsSingleSlider And IsLatitude Then
            If ReverseOperation = "No" Then
                SH = "Left"
            Else
                SH = "Right"
            End If
        End If

        ' Flanged-three-sides units whose key names the 3 1/4 inch replacement frame are looked up
        ' under New Construction. A double hung selected as that replacement product is switched
        ' the other way. Replace is the Microsoft.VisualBasic function and replaces every
        ' occurrence.
        If IsFlangedThreeSides And PartNumberLookup.Contains("-Replacement : 3 1/4"" Frame") Then
            PartNumberLookup = Replace(PartNumberLookup, "Replacement : 3 1/4"" Frame", "New Construction")
        ElseIf SelectedProductName.Contains("Double Hung-Replacement : 3 1/4"" Frame") And PartNumberLookup.Contains("New Construction") Then
            PartNumberLookup = Replace(PartNumberLookup, "New Construction", "Replacement : 3 1/4"" Frame")
        End If

        ' Sliding doors with these models take "Ultra" when it is chosen, "199" for a Classic
        ' Series unit unless ApplyScreen144 was cleared, and otherwise "144". This overrides the
        ' exterior sliding-screen SH set above.
        If IsSlidingDoor And (UnitModel = "Garden-Aire" Or UnitModel = "Garden-Aire (Pre-107)" _
                        Or UnitModel = "Ultra" Or UnitModel = "Complementary Forgent - Wood") Then
            'M06.30.06
            If UltraScreen = "Yes" Then
                SH = "Ultra"
            ElseIf SCREENType = "Classic Series" And ApplyScreen144 Then
                SH = "199"
            Else
                SH = "144"
            End If
        End If
        ' Viewport units choose SH from the #144 Screen answer: "Yes" gives "144", "No" gives
        ' "199", and anything else leaves SH unchanged.
        If UnitModel = "Viewport" Then
            If HalfScreenHardware = "Yes" Then
                SH = "144"
            ElseIf HalfScreenHardware = "No" Then
                SH = "199"
            End If
        End If

        ' This rule also takes Teutonic (Is4500) sliding doors, which the SH rule above does not
        ' cover.
        If IsSlidingDoor And (UnitModel = "Garden-Aire" Or UnitModel = "Garden-Aire (Pre-107)" _
                                 Or UnitModel = "Ultra" Or UnitModel = "Complementary Forgent - Wood" _
                                 Or Is4500) Then

            ' For over-68 screens outside the #107, Pre-#107 and Pre-#217 vintages, the listed
            ' hinging codes give "Left" and everything else "Right". That list includes FAAFL on
            ' the second screen, or AFA and FAAFR on the first screen.
            If CC_IsOver68SlidingScreen(oWindow) And Not (UnitFrameVintage = "#107" Or UnitFrameVintage = "Pre-#107" Or UnitFrameVintage = "Pre-#217") Then 'M05.20.11...
                If UnitHinging = "Left to Right OSV" Or UnitHinging = "AF" Or UnitHinging = "SAF" Or UnitHinging = "AFS" Or (UnitHinging = "FAAFL" And WhichScreen = "Screen2") Or ((UnitHinging = "AFA" Or UnitHinging = "FAAFR") And WhichScreen = "Screen") Then
                    SASH = "Left"
                Else
                    SASH = "Right"
                End If
            ElseIf ((UnitModel = "Garden-Aire" Or UnitModel = "Ultra" Or UnitModel = "Complementary Forgent - Wood") And (UnitHinging = "FAAFL" Or UnitHinging = "FAAFR")) Then
                ' FAAFL puts its second screen centre-left, and FAAFR its first screen; the other
                ' screen of each gets centre-right.
                If (UnitHinging = "FAAFL" And WhichScreen = "Screen2") Or (UnitHinging = "FAAFR" And WhichScreen = "Screen") Then
                    SASH = "CenterLeft"
                Else
                    SASH = "CenterRight"

                End If

            End If

            ' A second screen on FAAFL or FAAFR gets "W/Astragal" appended, so "Right" becomes
            ' "RightW/Astragal". A centre mark left on the first screen is reset to "-".
            If (UnitModel = "Garden-Aire" Or UnitModel = "Ultra" Or UnitModel = "Complementary Forgent - Wood") Then
                If (UnitHinging = "FAAFL" And WhichScreen = "Screen2") _
                        Or (UnitHinging = "FAAFR" And WhichScreen = "Screen2") Then
                    SASH = SASH & "W/Astragal"
                ElseIf SASH = "CenterLeft" Or SASH = "CenterRight" Then
                    SASH = "-"
                End If
            End If

        End If

        ' Teutonic triple sliding door keys, including remapped Forgent Glastra ones, pass these
        ' four hinging codes through unchanged as SASH, replacing any hand set above.
        If PartNumberLookup.StartsWith("Teutonic Series-TripleSlidingDoor") Then
            If UnitHinging = "FAFL" Or UnitHinging = "FAFR" Or UnitHinging = "AFFR" Or UnitHinging = "FFAL" Then
                SASH = UnitHinging
            End If
        End If

        ' The lookup receives the finished key together with SH and SASH, and its result is
        ' returned unchanged.
        ScreenProductCode = CommonConstants.PK_LookupAttribute(oWindow, "231", PartNumberLookup, SH, SASH)

        Return ScreenProductCode

    End Function
End Class
