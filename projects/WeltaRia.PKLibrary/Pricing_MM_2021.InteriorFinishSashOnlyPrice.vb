' Computes the extra charge for interior finish on the sash of a window or door unit in the
' Pricing_MM_2021 price library. It climbs from the given unit to its root window and reads
' product-type flags, finish and color answers from the root. Sash-only answers (material,
' hinging, model, panel style) come from the unit itself. From these it measures a sash length
' figure by product type, rounds it to 0.1 and multiplies it by a per-finish rate looked up in the
' unit's price book. Later blocks may scale or replace that price for glasstra lengths, stains,
' fiberglass panels, corner sections and Forgent products.
Imports WeltaRia
Imports TormeVex

Partial Public Class Pricing_MM_2021
    Inherits VSAPKLibrary


#Region "TempSalesAdjustmentPricing"


    ''' <summary>
    ''' Returns 0 for other shapes, and for any unit whose series, finish and product flags match
    ''' none of the pricing branches. The steps run in order because each later block scales or
    ''' overwrites the price left by the one before it.
    ''' </summary>
    Private Function InteriorFinishSashOnlyPrice(ByVal oCommon As VSACommon, ByVal oWindow As Window) As Single

        ' Product-type flags, all filled from the root window so that a sub-unit is priced by the
        ' product it belongs to.
        Dim IsPivotDoor As Boolean
        Dim IsDoor As Boolean
        Dim IsAwning As Boolean
        Dim IsCasement As Boolean
        Dim IsCasementTransomPicture As Boolean
        Dim IsSashOnly As Boolean
        Dim IsDirectSet As Boolean
        Dim IsRectangular As Boolean
        Dim IsFoldingDoor As Boolean
        Dim IsSlidingDoor As Boolean
        Dim IsSlidingDoorTransom As Boolean
        Dim IsSwingingDoorTransom As Boolean
        Dim IsSashKit As Boolean
        Dim IsCasementGroup As Boolean
        Dim IsWindow As Boolean
        Dim IsDoubleSingleHungTransom As Boolean
        Dim IsTiltTurn As Boolean
        Dim IsDoubleHung As Boolean
        Dim IsSingleHung As Boolean
        Dim IsDoubleSlider As Boolean
        Dim IsDoubleSingleHungStudio As Boolean
        Dim IsTripleSlider As Boolean
        Dim IsStandardRoundTop As Boolean
        Dim IsSpecialRadius As Boolean
        Dim IsLiftandSlide As Boolean
        Dim IsInswingCasement As Boolean
        Dim IsFrenchCasement As Boolean
        Dim IsWindowInswingFrenchCasement As Boolean
        Dim IsForgent As Boolean
        Dim IsExteriorDoor As Boolean
        Dim IsPocketWindow As Boolean
        Dim IsDoubleHungProduct As Boolean
        Dim IsMajestaProduct As Boolean
        Dim IsMagnumProduct As Boolean
        Dim IsMultiSlide As Boolean
        Dim IsLooseSash As Boolean
        Dim IsCornerSection As Boolean
        Dim isNewKDoorPanels As Boolean
        Dim IsSingleSliding As Boolean
        Dim IsDoubleSliding As Boolean
        Dim IsTripleSliding As Boolean
        Dim IsQuadSliding As Boolean
        Dim IsVistaLuxe As Boolean

        ' Stays 0 unless a pricing branch assigns it, so an unmatched unit adds nothing.
        Dim price As Single = 0.0

        ' Stile and sash-unit selection flags: SU Left, Right, Center, Top, Bottom and All pick
        ' which sashes are charged.
        Dim blnIsRegularStiles As Boolean
        Dim blnIsWideStiles As Boolean
        Dim blnIsSUAll As Boolean
        Dim blnIsSULeft As Boolean
        Dim blnIsSURight As Boolean
        Dim blnIsSULeftandRight As Boolean
        Dim blnIsSUCenter As Boolean
        Dim blnIsSUTop As Boolean
        Dim blnIsSUBottom As Boolean
        Dim strTransomNumber As String
        Dim strInteriorFinish As String
        Dim strInteriorColor As String
        Dim strInteriorSashColor As String
        Dim strInteriorSashFinish As String
        Dim strSashHinging As String
        Dim strSashMaterial As String
        Dim strModel As String
        Dim blnIFS_SO As Boolean
        Dim sOSMType As String
        Dim sPanelType As String
        Dim sGlasstraLength As String
        Dim parentPriceBookID As Integer
        Dim CenterSashOSMWidth As Single
        Dim CenterSashOSMHeight As Single
        Dim FlankerSashOSMWidth As Single
        Dim FlankerSashOSMHeight As Single
        Dim ActualSashOSMWidth As Single
        Dim ActualSashOSMHeight As Single
        Dim BottomSashOSMHeight As Single
        Dim TopSashOSMHeight As Single
        Dim BottomSashOSMWidth As Single
        Dim TopSashOSMWidth As Single
        ' Glass sizes for doors, lift and slide, and hung units. The sash-size variables below
        ' hold the outer sizes returned by the shared custom-value calculations.
        Dim ActualGSWidth As Single
        Dim ActualGSBottomHeight As Single
        Dim GSWidth As Single
        Dim GSTopHeight As Single
        Dim GSBottomHeight As Single
        Dim SashSqInches As Single
        Dim parentWindow As Window
        Dim bSularge As Boolean

        ' Panel count taken from the windowset layout; it stays 0 when that question is absent, so
        ' every step that multiplies by it then yields 0.
        Dim tempPanels As Single

        ' Walks up to the top-most window; finish, color and product answers are read from that
        ' root rather than from the sash being priced.
        parentWindow = oWindow
        While (parentWindow.ParentWindow IsNot Nothing)
            parentWindow = parentWindow.ParentWindow
        End While

        ' The price book comes from the unit's own library object, and every rate lookup below
        ' passes it.
        parentPriceBookID = GetPriceBookID(oWindow.LibraryObject)

        If (CC_IsOtherShape(oWindow)) Then
            Return price
        End If

        Dim BBEnteredValue As String
        ' Panel Style answer; later checks match "Full Lite" exactly and "Custom Panel Style" as a
        ' substring.
        BBEnteredValue = GetQuestionCurrentBackEndValue(oWindow, "Unit", "Panel Style", True)
        blnIsRegularStiles = CC_IsRegularStiles(oWindow)
        blnIsWideStiles = CC_IsWideStiles(oWindow)
        strTransomNumber = GetQuestionCurrentBackEndValue(parentWindow, "Unit", "Number of Sash in Transom Frame", True)
        strSashMaterial = GetQuestionCurrentBackEndValue(oWindow, "Unit", "Sash Material", True)
        strModel = GetQuestionCurrentBackEndValue(oWindow, "Unit", "Model", True)
        ' If Interior Finish is blank, it falls back to Interior Sash Finish a few lines below, so
        ' window-rate lookups keyed on it still get a finish name.
        strInteriorFinish = GetQuestionCurrentBackEndValue(parentWindow, "Species-Finish-Color", "Interior Finish", True)
        strInteriorSashFinish = GetQuestionCurrentBackEndValue(parentWindow, "Species-Finish-Color", "Interior Sash Finish", True)
        strInteriorColor = GetQuestionCurrentBackEndValue(parentWindow, "Species-Finish-Color", "Interior Color", True)
        strInteriorSashColor = GetQuestionCurrentBackEndValue(parentWindow, "Species-Finish-Color", "Interior Sash Color", True)
        strSashHinging = GetQuestionCurrentBackEndValue(oWindow, "Unit", "Hinging", True)
        sPanelType = ""
        sGlasstraLength = ""
        If strInteriorFinish = "" Then
            strInteriorFinish = strInteriorSashFinish
        End If
        blnIFS_SO = False
        IsDoor = CC_IsDoor(parentWindow)
        IsWindow = CC_IsWindow(parentWindow)
        IsForgent = CC_IsForgent(parentWindow)
        IsExteriorDoor = CC_IsExteriorDoor(parentWindow)
        IsPivotDoor = False
        'special check for pivot doors in the VistaLuxe collection
        If CC_IsPivotDoor(parentWindow) And Not CC_IsVistaLuxeAL(parentWindow) Then IsPivotDoor = True
        IsFoldingDoor = CC_IsFoldingDoorOrWindow(parentWindow)
        IsSlidingDoor = CC_IsSlidingDoor(parentWindow)
        IsLiftandSlide = CC_IsLiftandSlide(parentWindow)
        ' Despite its name, IsSashOnly is not read again in this method.
        IsSashOnly = CC_ExtPrice(parentWindow)
        IsCasementTransomPicture = CC_IsCasementTransomPicture(parentWindow)
        IsDirectSet = CC_IsDirectSet(parentWindow)
        IsRectangular = CC_IsRectangle(parentWindow)
        IsSlidingDoorTransom = CC_IsSlidingDoorTransom(parentWindow)
        IsSwingingDoorTransom = CC_IsSwingingDoorTransom(parentWindow)
        IsSashKit = CC_IsSashKit(parentWindow)
        IsCasement = CC_IsCasementProduct(parentWindow)
        IsDoubleSingleHungTransom = CC_IsDoubleSingleHungTransom(parentWindow)
        IsTiltTurn = CC_IsTiltTurn(parentWindow)
        IsDoubleHung = CC_IsDoubleHung(parentWindow)
        IsSingleHung = CC_IsSingleHung(parentWindow)
        IsDoubleSlider = CC_IsDoubleSlider(parentWindow)
        IsDoubleSingleHungStudio = CC_IsDoubleSingleHungStudio(parentWindow)
        IsTripleSlider = CC_IsTripleSlider(parentWindow)
        IsStandardRoundTop = CC_IsStandardRoundTop(parentWindow)
        IsSpecialRadius = CC_IsSpecialRadius(parentWindow)
        IsInswingCasement = CC_IsInswingCasement(parentWindow)
        IsFrenchCasement = CC_IsFrenchCasement(parentWindow)
        IsWindowInswingFrenchCasement = CC_IsInswingFrenchCasement(parentWindow)
        IsCasementGroup = CC_IsCasement(parentWindow)
        IsAwning = CC_IsAwning(parentWindow)
        IsPocketWindow = CC_IsPocketWindow(parentWindow)
        IsDoubleHungProduct = CC_IsDoubleHungProduct(parentWindow)
        IsMajestaProduct = CC_IsMajestaProduct(parentWindow)
        IsMagnumProduct = CC_IsMagnumProduct(parentWindow)
        IsMultiSlide = CC_IsMultiSlide(parentWindow)
        IsCornerSection = CC_IsCornerSection(parentWindow)
        isNewKDoorPanels = CC_IsNewKDoorPanels(parentWindow)
        IsSingleSliding = CC_IsSingleSliding(parentWindow)
        IsDoubleSliding = CC_IsDoubleSliding(parentWindow)
        IsTripleSliding = CC_IsTripleSliding(parentWindow)
        IsQuadSliding = CC_IsQuadSliding(parentWindow)
        IsVistaLuxe = CC_IsVistaLuxe(parentWindow)
        IsLooseSash = CC_IsLooseSash(parentWindow)
        blnIsSUAll = CC_IsSUAll(parentWindow)
        blnIsSULeft = CC_IsSULeft(parentWindow)
        blnIsSURight = CC_IsSURight(parentWindow)
        blnIsSULeftandRight = CC_IsSULeftandRight(parentWindow)
        blnIsSUCenter = CC_IsSUCenter(parentWindow)
        blnIsSUTop = CC_IsSUTop(parentWindow)
        blnIsSUBottom = CC_IsSUBottom(parentWindow)

        ' The main pricing block only runs for these four series. A Forgent unit in another series
        ' can still be priced by the last block.
        If oWindow.SeriesName = "Heritage Series" Or
            oWindow.SeriesName = "Ultra Series" Or
            oWindow.SeriesName = "Classic Series" Or
            oWindow.SeriesName = "VistaLuxe Collection" Then
            blnIFS_SO = True
        End If

        ' Every size is reset to 0 so that a branch whose sizes were never calculated produces a
        ' length of 0 instead of a stale value.
        SashSqInches = 0
        GSWidth = 0
        GSTopHeight = 0
        GSBottomHeight = 0
        ActualGSWidth = 0
        ActualGSBottomHeight = 0
        TopSashOSMHeight = 0
        BottomSashOSMHeight = 0
        TopSashOSMWidth = 0
        BottomSashOSMWidth = 0
        ActualSashOSMWidth = 0
        ActualSashOSMHeight = 0
        FlankerSashOSMWidth = 0
        FlankerSashOSMHeight = 0
        CenterSashOSMWidth = 0
        CenterSashOSMHeight = 0

        ' Both the windowset and its layout question are checked for Nothing before the float
        ' value is read.
        If oWindow.ParentWindowset IsNot Nothing Then
            If oWindow.ParentWindowset.LayoutQuestions("Number of Panels Wide") IsNot Nothing Then
                tempPanels = oWindow.ParentWindowset.LayoutQuestions("Number of Panels Wide").CurrentFloatValue
            End If
        End If

        bSularge = False
        sOSMType = ""
        ' The seven darker interior colors, on either the frame or the sash, select the SPECIAL
        ' stain multiplier row. All other colors, blanks included, select DOUBLE.
        Select Case strInteriorColor
            Case "Brown Cherry", "Gunstock", "Fumed Oak", "Dark Walnut", "San Miguel", "Regency Mahogany", "Brown Mahogany"
                bSularge = True
        End Select

        Select Case strInteriorSashColor
            Case "Brown Cherry", "Gunstock", "Fumed Oak", "Dark Walnut", "San Miguel", "Regency Mahogany", "Brown Mahogany"
                bSularge = True
        End Select

        If bSularge = True Then
            sOSMType = "SPECIAL"
        Else
            sOSMType = "DOUBLE"
        End If


        'Doors

        If IsExteriorDoor Or IsFoldingDoor Or IsMultiSlide Or IsPivotDoor Then
            Dim wndLites As WindowList
            wndLites = oWindow.SubUnits.GetByType(SubUnitTypes.Lite)
            If wndLites.Count > 0 Then
                ActualGSBottomHeight = wndLites(0).Height
                ActualGSWidth = wndLites(0).Width
            End If
        End If

        ' Repeats the lite read and adds sliding doors. When only the center sash is selected, the
        ' width is replaced by the calculated center sash width, while the height stays that of
        ' the first lite.
        If IsExteriorDoor Or IsFoldingDoor Or IsMultiSlide Or IsPivotDoor Or IsSlidingDoor Then
            Dim wndLites As WindowList
            wndLites = oWindow.SubUnits.GetByType(SubUnitTypes.Lite)
            If wndLites.Count > 0 Then
                ActualGSWidth = wndLites(0).Width
                ActualGSBottomHeight = wndLites(0).Height
            End If
            If blnIsSUCenter Then
                ActualGSWidth = CSSharedFunctions.CustomValue("CalculateCenterSashOSMWidth", Nothing, oWindow)
            End If

        End If

        ' The panel type matters only for fiberglass sash. SDLT hinging wins, then a panel count
        ' of 1 or 2 picks a single or double door. It later chooses between the two fiberglass
        ' stain rows.
        If strSashMaterial = "Fiberglass" Then
            If strSashHinging = "SDLT" Then
                sPanelType = "SDLT"
            ElseIf tempPanels = "1" Then
                sPanelType = "SDOOR"
            ElseIf tempPanels = "2" Then
                sPanelType = "DDOOR"
            End If
        End If


        Dim SqInches As Single
        SqInches = 0
        ' Width plus height with half an inch added to each; for example, 36 by 60 gives 97. Only
        ' the Forgent finish price uses this value.
        SqInches = oWindow.Width + 0.5 + oWindow.Height + 0.5
        If IsLiftandSlide = True Then

            'For lift and slide doors the OSM goes out to the edge of the pane.
            Dim GlassOSMs As New WindowList
            For Each g As Window In FindSubUnits(oWindow, "Glass")
                GlassOSMs.Add(g)
            Next


            ' Takes the first Glass sub-unit and widens both sides by 7.25; a 40 by 80 pane
            ' becomes 47.25 by 87.25.
            If GlassOSMs.Count > 0 Then
                ActualGSWidth = GlassOSMs(0).Width
                ActualGSBottomHeight = GlassOSMs(0).Height

                ActualGSWidth = ActualGSWidth + 7.25
                ActualGSBottomHeight = ActualGSBottomHeight + 7.25

            End If
        End If

        ' Hung, pocket and sash-kit units get separate top and bottom sash sizes, plus the
        ' next-largest glass sizes, which are the only calculations here that receive oCommon.
        If IsDoubleHung Or IsSingleHung Or IsPocketWindow Or IsSashKit Then
            TopSashOSMWidth = CSSharedFunctions.CustomValue("CalculateTopSashOSMWidth", Nothing, oWindow)
            BottomSashOSMWidth = CSSharedFunctions.CustomValue("CalculateBottomSashOSMWidth", Nothing, oWindow)
            TopSashOSMHeight = CSSharedFunctions.CustomValue("CalculateTopSashOSMHeight", Nothing, oWindow)
            BottomSashOSMHeight = CSSharedFunctions.CustomValue("CalculateBottomSashOSMHeight", Nothing, oWindow)
            GSWidth = CSSharedFunctions.CustomValue("GetNextLargestGSWidth", oCommon, oWindow)
            GSTopHeight = CSSharedFunctions.CustomValue("GetNextLargestTopGSHeight", oCommon, oWindow)
            GSBottomHeight = CSSharedFunctions.CustomValue("GetNextLargestBottomGSHeight", oCommon, oWindow)
        End If

        ' Single-sash products, transoms and fiberglass exterior doors share one sash size.
        ' Transoms are included here so that the transom branches below have sizes to use.
        If IsCasementGroup Or IsAwning Or IsCasementTransomPicture Or IsInswingCasement Or IsSwingingDoorTransom Or IsSlidingDoorTransom Or IsDoubleSingleHungStudio Or IsDoubleSingleHungTransom Or IsTiltTurn Or (IsExteriorDoor And strSashMaterial = "Fiberglass") Then
            ActualSashOSMWidth = CSSharedFunctions.CustomValue("CalculateSashOSMWidth", Nothing, oWindow)
            ActualSashOSMHeight = CSSharedFunctions.CustomValue("CalculateSashOSMHeight", Nothing, oWindow)
        End If

        ' Because And binds tighter than Or, triple sliders and triple slidings get flanker sizes
        ' whatever sash is selected. Quad sliding units need an SU Left, Right, Left and Right, or
        ' All selection.
        If IsDoubleSlider Or IsSingleSliding Or IsDoubleSliding Or IsWindowInswingFrenchCasement Or IsFrenchCasement Or (IsTripleSlider Or IsTripleSliding Or IsQuadSliding And (blnIsSULeftandRight Or blnIsSULeft Or blnIsSURight Or blnIsSUAll)) Then
            FlankerSashOSMWidth = CSSharedFunctions.CustomValue("CalculateFlankerSashOSMWidth", Nothing, oWindow)
            FlankerSashOSMHeight = CSSharedFunctions.CustomValue("CalculateFlankerSashOSMHeight", Nothing, oWindow)
        End If

        ' The same precedence applies: only quad sliding units depend on the Center or All
        ' selection for center sash sizes.
        If IsTripleSlider Or IsTripleSliding Or IsQuadSliding And (blnIsSUCenter Or blnIsSUAll) Then
            CenterSashOSMWidth = CSSharedFunctions.CustomValue("CalculateCenterSashOSMWidth", Nothing, oWindow)
            CenterSashOSMHeight = CSSharedFunctions.CustomValue("CalculateCenterSashOSMHeight", Nothing, oWindow)
        End If


        ' The first matching branch sets the length, which is twice (width plus height) over 12; a
        ' 30 by 50 sash gives 160/12 = 13.33. For a fiberglass exterior door with all sash
        ' selected, it is multiplied by the panel count.
        If IsCasementGroup Or IsAwning Or IsCasementTransomPicture Or IsInswingCasement Or IsDoubleSingleHungStudio Or IsDoubleSingleHungTransom Or IsTiltTurn Or (IsExteriorDoor And strSashMaterial = "Fiberglass") Then
            SashSqInches = (ActualSashOSMWidth + ActualSashOSMHeight) * 2 / 12
            If IsExteriorDoor And strSashMaterial = "Fiberglass" And blnIsSUAll Then
                SashSqInches = (ActualSashOSMWidth + ActualSashOSMHeight) * 2 / 12 * tempPanels
            End If
        ElseIf (IsSwingingDoorTransom Or IsSlidingDoorTransom) And (Not blnIsSUAll Or strTransomNumber = "1 Sash in 1 Frame") Then
            'Only charge for 1 transom
            SashSqInches = (ActualSashOSMWidth + ActualSashOSMHeight) * 2 / 12
        ElseIf (IsSwingingDoorTransom Or IsSlidingDoorTransom) And strTransomNumber = "2 Sash in 1 Frame" And blnIsSUAll Then
            'Charge for 2 transom sections
            SashSqInches = (ActualSashOSMWidth + ActualSashOSMHeight) * 2 / 12 * 2
        ElseIf (IsSwingingDoorTransom Or IsSlidingDoorTransom) And strTransomNumber = "3 Sash in 1 Frame" And blnIsSUAll Then
            'Charge for 3 transom sections
            SashSqInches = (ActualSashOSMWidth + ActualSashOSMHeight) * 2 / 12 * 3
        ElseIf (IsSwingingDoorTransom Or IsSlidingDoorTransom) And strTransomNumber = "4 Sash in 1 Frame" And blnIsSUAll Then
            'Charge for 4 transom sections
            SashSqInches = (ActualSashOSMWidth + ActualSashOSMHeight) * 2 / 12 * 4
        ElseIf (IsDoubleSlider Or IsSingleSliding Or IsDoubleSliding Or IsWindowInswingFrenchCasement Or IsFrenchCasement) And (blnIsSULeft Or blnIsSURight) Then
            'Charge for one window
            SashSqInches = (FlankerSashOSMWidth + FlankerSashOSMHeight) * 2 / 12
        ElseIf (IsDoubleSlider Or IsSingleSliding Or IsDoubleSliding Or IsWindowInswingFrenchCasement Or IsFrenchCasement) And blnIsSUAll Then
            'Charge for two windows
            SashSqInches = (FlankerSashOSMWidth + FlankerSashOSMHeight) * 2 / 12 * 2
        ElseIf (IsDoubleHung Or IsSingleHung Or IsPocketWindow Or IsSashKit) And blnIsSUTop Then
            'for the top sash
            SashSqInches = (TopSashOSMWidth + TopSashOSMHeight) * 2 / 12
        ElseIf (IsDoubleHung Or IsSingleHung Or IsPocketWindow Or IsSashKit) And blnIsSUBottom Then
            'for the lower sash
            SashSqInches = (BottomSashOSMWidth + BottomSashOSMHeight) * 2 / 12
        ElseIf (IsDoubleHung Or IsSingleHung Or IsPocketWindow Or IsSashKit) And (blnIsSUAll) Then
            ' With all sash selected on a hung unit, the length comes from the next-largest glass
            ' sizes plus fixed allowances. Glass 30 wide with 25 top and 25 bottom gives (34 + 56)
            ' * 2 / 12 = 15.
            SashSqInches = (GSWidth + 4 + (GSTopHeight + GSBottomHeight + 6)) * 2 / 12
        ElseIf (IsTripleSlider Or IsTripleSliding Or IsQuadSliding) And blnIsSUAll Then
            ' With all sash selected, triple and quad sliders charge two flankers plus one center.
            ' A Left and Right selection charges only the two flankers.
            SashSqInches =
                ((FlankerSashOSMWidth + FlankerSashOSMHeight) * 2 / 12 * 2) + ((CenterSashOSMWidth + CenterSashOSMHeight) * 2 / 12)
        ElseIf (IsTripleSlider Or IsTripleSliding Or IsQuadSliding) And (blnIsSULeft Or blnIsSURight) Then
            SashSqInches = (FlankerSashOSMWidth + FlankerSashOSMHeight) * 2 / 12
        ElseIf (IsTripleSlider Or IsTripleSliding Or IsQuadSliding) And blnIsSUCenter Then
            SashSqInches = (CenterSashOSMWidth + CenterSashOSMHeight) * 2 / 12
        ElseIf (IsTripleSlider Or IsTripleSliding Or IsQuadSliding) And blnIsSULeftandRight Then
            SashSqInches = ((FlankerSashOSMWidth + FlankerSashOSMHeight) * 2 / 12 * 2)
        End If

        ' For non-fiberglass doors, the glass size replaces any length set above. It gives one
        ' panel unless all sash are selected, in which case it is multiplied by the panel count.
        If IsDoor And strSashMaterial <> "Fiberglass" Then
            If (IsSlidingDoor Or IsExteriorDoor Or IsFoldingDoor Or IsMultiSlide Or IsLiftandSlide Or IsPivotDoor) And Not blnIsSUAll Then
                SashSqInches = ((ActualGSWidth + ActualGSBottomHeight) * 2 / 12)
            ElseIf (IsSlidingDoor Or IsExteriorDoor Or IsFoldingDoor Or IsMultiSlide Or IsLiftandSlide Or IsPivotDoor) Then
                SashSqInches = ((ActualGSWidth + ActualGSBottomHeight) * 2 / 12) * tempPanels
            End If
        End If


        ' For AFA-hinged sliding doors with all sash selected, the width counts eight times and
        ' the height six. Glass 30 by 80 gives (240 + 480) / 12 = 60.
        If IsSlidingDoor And strSashHinging = "AFA" And blnIsSUAll Then SashSqInches = ((ActualGSWidth * 8) + (ActualGSBottomHeight * 6)) / 12

        ' The length is rounded to the nearest 0.1 before any rate is applied; 13.33 becomes 13.3.
        SashSqInches = CType(SharedLibrary.MathHelpers.Round(SashSqInches, 0.1, GeneralMath.RoundDirection.Closest), Single)

        Dim strColor As String
        strColor = "-"
        ' The color key is "white" only for a colored prefinish in one of the two whites; every
        ' other case looks up the "-" row.
        If strInteriorFinish = "Colored Prefinish" Or strInteriorSashFinish = "Colored Prefinish" Then
            If (strInteriorColor = "Bright White" Or strInteriorSashColor = "Bright White" Or strInteriorColor = "Ultra Pure White" Or strInteriorSashColor = "Ultra Pure White") Then
                strColor = "white"
            End If
        End If
        'Pricing starts here

        If blnIFS_SO And Not (strInteriorFinish = "Unfinished" Or strInteriorSashFinish = "Unfinished") Then
            ' Window rates are keyed by the frame finish and rounded to a whole amount. Double
            ' Coat Clear is then halved; at 13.3 units and a rate of 10, 133 becomes 66.5.
            If IsWindow Then
                Dim decTempPrice As Single
                decTempPrice = oWindow.LookupPricingAttr(strInteriorFinish, "507", strColor, "-", parentPriceBookID)
                price = SharedLibrary.MathHelpers.Round(SashSqInches * decTempPrice, 1.0F, GeneralMath.RoundDirection.Closest)
                If strInteriorFinish = "Double Coat Clear" Then
                    price = price / 2
                End If
            ElseIf IsSlidingDoor And blnIsRegularStiles Then
                Dim decTempPrice As Single
                decTempPrice = oWindow.LookupPricingAttr(strInteriorFinish, "471", strColor, "-", parentPriceBookID)
                price = SharedLibrary.MathHelpers.Round(SashSqInches * decTempPrice, 1.0F, GeneralMath.RoundDirection.Closest)
            ElseIf IsSlidingDoor And (blnIsWideStiles Or (Not blnIsWideStiles And Not blnIsRegularStiles)) Then
                Dim decTempPrice As Single
                decTempPrice = oWindow.LookupPricingAttr(strInteriorSashFinish, "465", strColor, "Int", parentPriceBookID)
                price = SharedLibrary.MathHelpers.Round(SashSqInches * decTempPrice, 1.0F, GeneralMath.RoundDirection.Closest)
            ElseIf (IsExteriorDoor Or IsFoldingDoor Or IsMultiSlide Or IsPivotDoor) And (Not BBEnteredValue.Contains("Custom Panel Style")) Then
                Dim decTempPrice As Single
                decTempPrice = oWindow.LookupPricingAttr(strInteriorSashFinish, "465", strColor, "Int", parentPriceBookID)
                price = SharedLibrary.MathHelpers.Round(SashSqInches * decTempPrice, 1.0F, GeneralMath.RoundDirection.Closest)
                ' Fiberglass sash in K-Kron2 is charged half the looked-up door price.
                If strSashMaterial = "Fiberglass" And strInteriorSashFinish = "K-Kron2" Then
                    price = price / 2
                End If
            ElseIf IsLiftandSlide Then
                Dim decTempPrice As Single
                decTempPrice = oWindow.LookupPricingAttr(strInteriorFinish, "471", strColor, "-", parentPriceBookID)
                price = SharedLibrary.MathHelpers.Round(SashSqInches * decTempPrice, 1.0F, GeneralMath.RoundDirection.Closest)
            End If

            ' For non-fiberglass swing, folding, multi-slide and pivot doors that are not Full
            ' Lite and not a custom style, or any Craftsman model, the price may be replaced by a
            ' glasstra length price.
            If (IsExteriorDoor Or IsFoldingDoor Or IsMultiSlide Or IsPivotDoor) And (BBEnteredValue <> "Full Lite" And Not BBEnteredValue.Contains("Custom Panel Style") Or strModel = "Craftsman") And strSashMaterial <> "Fiberglass" Then

                If (strInteriorSashFinish = "KP2 Primed" Or strInteriorSashFinish = "Double Coat Clear" Or strInteriorSashFinish = "Colored Prefinish" Or strInteriorSashFinish = "Primed Latex" Or strInteriorSashFinish = "Stain with Double Coat Sealer" Or strInteriorSashFinish = "K-Kron2") Then
                    'Glasstra pricing by length
                    If strSashHinging <> "SDLT" Then
                        ' Glass taller than 96 selects the "999" row; exactly 96 still selects
                        ' "96".
                        If ActualGSBottomHeight > 96 Then
                            sGlasstraLength = "999"
                        Else
                            sGlasstraLength = "96"
                        End If
                        Dim decTempPrice As Single
                        decTempPrice = oWindow.LookupPricingAttr(strInteriorSashFinish, "9", sGlasstraLength, "Int", parentPriceBookID)
                        ' Without SDLT hinging, the glasstra rate replaces the price only for
                        ' loose sash. It is multiplied by the panel count when all sash are
                        ' selected and rounded to 0.05.
                        If IsLooseSash Then
                            If blnIsSUAll Then
                                price = CType(SharedLibrary.MathHelpers.Round(decTempPrice * tempPanels, 0.05, GeneralMath.RoundDirection.Closest), Single)
                            Else
                                price = CType(SharedLibrary.MathHelpers.Round(decTempPrice, 0.05, GeneralMath.RoundDirection.Closest), Single)
                            End If
                        End If
                    ElseIf strSashHinging = "SDLT" Then
                        If ActualGSBottomHeight > 96 Then
                            sGlasstraLength = "999"
                        Else
                            sGlasstraLength = "96"
                        End If
                        Dim decTempPrice As Single
                        decTempPrice = oWindow.LookupPricingAttr(strInteriorSashFinish, "11", sGlasstraLength, "Int", parentPriceBookID)
                        ' With SDLT hinging, the glasstra rate times the panel count always
                        ' replaces the price, without rounding.
                        price = decTempPrice * tempPanels
                    End If

                End If
            End If

            'this block needs to be under the block above.
            If strInteriorFinish = "Stain with Double Coat Sealer" Or strInteriorSashFinish = "Stain with Double Coat Sealer" Or strInteriorSashFinish = "Stained" Then
                Dim decTempPrice As Single
                ' This step multiplies whatever price the earlier steps left, including a glasstra
                ' price. The factor comes from the SPECIAL or DOUBLE row chosen by the interior
                ' colors above.
                decTempPrice = oWindow.LookupPricingAttr(sOSMType, "37", "-", "-", parentPriceBookID)
                price = CType(SharedLibrary.MathHelpers.Round(price * decTempPrice, 0.05, GeneralMath.RoundDirection.Closest), Single)
            End If

            ' Stained fiberglass new K door panels switch from the calculated price to a flat
            ' panel price divided by the root window's discount, rounded to whole units; 200 over
            ' 0.8 gives 250.
            If isNewKDoorPanels And strSashMaterial = "Fiberglass" And strInteriorSashFinish = "Stained" Then
                If IsLooseSash And Not sPanelType = "SDLT" Then

                    Dim TotalDiscount As Single
                    Dim PanelPrice As Single
                    PanelPrice = oWindow.LookupPricingAttr("Panel Stain", "637", "-", "-", parentPriceBookID)
                    TotalDiscount = parentWindow.LookupPricingAttr("Discount", "635", "-", "-", parentPriceBookID)

                    price = PanelPrice / TotalDiscount
                    price = SharedLibrary.MathHelpers.Round(price, 1, GeneralMath.RoundDirection.Closest)

                ElseIf IsLooseSash And sPanelType = "SDLT" Then
                    Dim TotalDiscount As Single
                    Dim PanelPrice As Single
                    PanelPrice = oWindow.LookupPricingAttr("SL Panel Stain", "637", "-", "-", parentPriceBookID)
                    TotalDiscount = parentWindow.LookupPricingAttr("Discount", "635", "-", "-", parentPriceBookID)

                    price = PanelPrice / TotalDiscount
                    price = SharedLibrary.MathHelpers.Round(price, 1, GeneralMath.RoundDirection.Closest)

                End If

                ' For exterior doors this multiplication applies only after a loose-sash branch,
                ' since the carried-over price already counts each panel. For other units it also
                ' scales the price carried over from the earlier steps.
                If blnIsSUAll And (IsLooseSash Or Not IsExteriorDoor) Then
                    price = price * tempPanels
                End If

            End If


            ' Corner sections of exterior doors are not charged for finish unless the sash finish
            ' is K-Kron2, which takes a flat price.
            If IsCornerSection And IsExteriorDoor Then
                price = 0
                If strInteriorSashFinish = "K-Kron2" Then
                    price = oWindow.LookupPricingAttr("KKron", "636", "-", "-", parentPriceBookID)
                End If
            End If
        End If

        ' The Forgent block runs outside the series check, so it can overwrite a price from the
        ' block above or set one when that block was skipped.
        If IsForgent Then
            'forgent glasstra

            If (strModel = "Glastra/Wood") And strInteriorSashFinish = "Primed Latex" Then
                ' Glastra/Wood models in Primed Latex get a flat sash-only price.
                price = oWindow.LookupPricingAttr("WoodGlastra", "1680", "Sash Only", "-", parentPriceBookID)
            End If

            ' These three finishes are priced per unit of the width-plus-height figure from the
            ' start of the method, rounded to 0.05. With 97 and a rate of 2, the price is 194.
            If strInteriorSashFinish = "Double Coat Clear" Or (strInteriorSashFinish = "Stain with Double Coat Sealer") Or (strInteriorSashFinish = "Interior Paint") Then
                Dim tmp As Single
                tmp = oWindow.LookupPricingAttr(strInteriorSashFinish, "1680", "Sash Only", "-", parentPriceBookID)
                price = CType(SharedLibrary.MathHelpers.Round(SqInches * tmp, 0.05, GeneralMath.RoundDirection.Closest), Single)
            End If
        End If

        ' The result is in the price book's units and is not rounded again here; only the branches
        ' that took it have rounded it.
        Return price

    End Function

#End Region

End Class
