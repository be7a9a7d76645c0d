' Computes the nonstandard-size surcharge for one configured window as a Single. It first
' classifies the unit through the CC_ predicates and reads configurator answers. A series of
' product-family blocks then fill the shared accumulators: FrmTotal for the whole frame or
' complete unit, and TotalPartAmount for the sash portion. Each block looks up amounts by series
' and price book, then turns them into TotalAmount according to whether the unit is complete, a
' loose frame or a loose sash. The family blocks are independent Ifs, so a later matching block
' overwrites TotalAmount, and an approved octagon vent zeroes the result at the end.
Imports System.Math
Imports WeltaRia
Imports ZALDETIA.ParadigmDS
Imports ZALDETIA.ParadigmB
Imports ZALDETIA.TableServices

Partial Public Class TaldaNix_2021 : Inherits VSAPKLibrary


#Region "Pricing Library"


#Region "Private Methods"

   ''' <summary>
   ''' Returns 0 whenever no block assigns TotalAmount. Values that one block leaves in WidthAmount,
   ''' HeightAmount, FrmTotal or TotalPartAmount stay there unless a later block reassigns them, so
   ''' the order of the family blocks matters.
   ''' </summary>
   Private Function NonStandardSizeCharge(ByVal oCommon As VSACommon, ByVal oWindow As Window) As Single

      '  OCTAGONS  ARE EXEMPTED FROM THE NONSTANDARD SIZE CHARGE
      Dim Custom As Boolean
      Dim CustomWidth As Boolean
      Dim CustomHgt As Boolean
      Dim Oversize As Boolean
      Dim RemodSize As Boolean
      Dim OversizeOWC As Boolean
      Dim IsVinyl As Boolean
      Dim IsCasProduct As Boolean
      Dim IsDHProduct As Boolean
      Dim IsCas As Boolean
      Dim IsAwn As Boolean
      Dim IsFCas As Boolean
      Dim IsCasAwnPict As Boolean
      Dim IsCasAwnTransom As Boolean
      Dim IsInsCas As Boolean
      Dim IsInsFCas As Boolean
      Dim IsCasTransomPict As Boolean
      Dim IsSashKit As Boolean
      Dim IsDHSHT As Boolean
      Dim IsDHCase As Boolean
      Dim IsSHCase As Boolean
      Dim IsPWCase As Boolean
      Dim IsDHSSHS As Boolean
      Dim IsDSL As Boolean
      Dim IsTSL As Boolean
      Dim IsMajestaDH As Boolean
      Dim IsMagnum As Boolean
      Dim IsOW As Boolean
      Dim IsSS As Boolean
      Dim IsDS As Boolean
      Dim IsTS As Boolean
      Dim IsQS As Boolean
      Dim IsTT As Boolean
      Dim IsDoor As Boolean
      Dim IsIntDr As Boolean
      Dim IsExtDr As Boolean
      Dim IsSwingDrTrans As Boolean
      Dim IsSlidingDr As Boolean
      Dim IsSlidingDrTrans As Boolean
      Dim IsCasementBay As Boolean
      Dim IsCasementBow As Boolean
      Dim IsDHBay As Boolean
      Dim IsSHBay As Boolean
      Dim IsDHSHStB As Boolean
      Dim IsCSBayPict As Boolean
      Dim IsSTR As Boolean
      Dim IsSpecialRadius As Boolean
      Dim IsSGeoStat As Boolean
      Dim IsSGeoVent As Boolean
      Dim IsSGeo As Boolean
      Dim IsSBow As Boolean
      Dim IsSBay As Boolean
      Dim IsFCSprcedAsCS As Boolean
      Dim IsInswCSprcedAsCS As Boolean
      Dim IsMultiWideCas As Boolean
      Dim IsDHStudioSameSize As Boolean
      Dim IsStatInswgCSprcedAsPict As Boolean
      Dim OctagonVent As Boolean
      Dim IsRectangle As Boolean

      Dim iPriceBookID As Integer
      ' The price book ID is passed as the last argument of every DataAccess.LookupPricingAttr
      ' call below, so all amounts come from the same book.
      iPriceBookID = Me.GetPriceBookID(oWindow.LibraryObject)

      Custom = CC_IsCustomSizeUnit(oWindow)
      ' CustomWidth and CustomHgt gate almost every lookup; they are not final here, because the
      ' studio recalculation can set them and the awning exception can clear CustomHgt.
      CustomWidth = CC_IsCustomWidthUnit(oWindow)
      CustomHgt = CC_IsCustomHeightUnit(oWindow)
      Oversize = CC_IsOversized(oWindow)
      RemodSize = CC_IsRemodSize(oWindow)
      OversizeOWC = CC_IsOversizedOWClassic(oWindow)
      IsVinyl = CC_IsVinyl(oWindow)
      IsCasProduct = CC_IsCasementProduct(oWindow)
      IsDHProduct = CC_IsDHProduct(oWindow)
      IsCas = CC_IsCasement(oWindow)
      IsAwn = CC_IsAwning(oWindow)
      IsFCas = CC_IsFrenchCasement(oWindow)
      IsCasAwnPict = CC_IsCasementAwningPicture(oWindow)
      IsCasAwnTransom = CC_IsCasementAwningTransom(oWindow)
      IsInsCas = CC_IsInswingCasement(oWindow)
      IsInsFCas = CC_IsInswingFrenchCasement(oWindow)
      IsCasTransomPict = CC_IsCasementTransomPicture(oWindow)
      IsSashKit = CC_IsSashKit(oWindow)
      IsDHSHT = CC_IsDoubleSingleHungTransom(oWindow)
      IsDHCase = CC_IsDoubleHung(oWindow)
      IsSHCase = CC_IsSingleHung(oWindow)
      IsPWCase = CC_IsPocketWindow(oWindow)
      IsDHSSHS = CC_IsDoubleSingleHungStudio(oWindow)
      IsDSL = CC_IsDoubleSlider(oWindow)
      IsTSL = CC_IsTripleSlider(oWindow)
      IsMajestaDH = CC_IsMajestaDH(oWindow)
      IsMagnum = CC_IsMagnumProduct(oWindow)
      IsOW = CC_IsOWClassic(oWindow)
      IsSS = CC_IsSingleSliding(oWindow)
      IsDS = CC_IsDoubleSliding(oWindow)
      IsTS = CC_IsTripleSliding(oWindow)
      IsQS = CC_IsQuadSliding(oWindow)
      IsTT = CC_IsTiltTurn(oWindow)
      IsDoor = CC_IsFoldingDoorOrWindow(oWindow)
      IsIntDr = CC_IsInteriorDoor(oWindow)
      IsExtDr = CC_IsExteriorDoor(oWindow)
      IsSwingDrTrans = CC_IsSwingingDoorTransom(oWindow)
      IsSlidingDr = CC_IsSlidingDoor(oWindow)
      IsSlidingDrTrans = CC_IsSlidingDoorTransom(oWindow)
      IsCasementBay = CC_IsCasementBay(oWindow)
      IsCasementBow = CC_IsCasementBow(oWindow)
      IsDHBay = CC_IsDoubleHungBay(oWindow)
      IsSHBay = CC_IsSingleHungBay(oWindow)
      IsDHSHStB = CC_IsStudioOfDHSHBay(oWindow)
      IsCSBayPict = CC_IsPictureOfCSBay(oWindow)
      IsSTR = CC_IsStandardRoundTop(oWindow)
      IsSpecialRadius = CC_IsSpecialRadius(oWindow)
      IsSGeoStat = CC_IsSpecialGeoStat(oWindow)
      IsSGeoVent = CC_IsSpecialGeoVent(oWindow)
      IsSGeo = CC_IsSpecialGeo(oWindow)
      IsSBow = CC_IsStandardSizeBow(oWindow)
      IsSBay = CC_IsStandardSizeBay(oWindow)
      IsFCSprcedAsCS = CC_IsFrenchCSpricedAsCS(oWindow)
      IsInswCSprcedAsCS = CC_IsInswgCSpricedAsCS(oWindow)
      IsMultiWideCas = CC_MultiWideCasementPricing(oWindow)
      IsDHStudioSameSize = CC_IsDHStudioSameSizeAsDH(oWindow)
      IsStatInswgCSprcedAsPict = CC_IsStatInswgCSpricedAsPict(oWindow)

      ' When true, this flag overrides every amount computed below and forces a result of 0.
      OctagonVent = CC_IsApprovedOctagonVent(oWindow)
      IsRectangle = CC_IsRectangle(oWindow)

      Const NOMINAL_SIZE_QUESTION As String = "Nominal Size"
      Dim NominalSize As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Unit", NOMINAL_SIZE_QUESTION, False)

      Const GLASS_QUESTION As String = "Glass"
      Dim IsInsulatedGlass As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Glass", GLASS_QUESTION, True)

      Const PRICING_LOOKUP_QUESTION As String = "Pricing Lookup"
      ' Used only as the lookup key for the inswing casement amount, in place of the series.
      Dim PricingLookupQuestion As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Unit", PRICING_LOOKUP_QUESTION, False)

      Const MODEL_QUESTION As String = "Model"
      ' Model is compared against exact strings: one swing door transom model skips pricing
      ' entirely, and the Majesta profile keeps the studio sash charge.
      Dim Model As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Unit", MODEL_QUESTION, True)
      Const CENTER_PICTURE_QUESTION As String = "Center Picture"
      Dim CenterPictureConfig As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Unit", CENTER_PICTURE_QUESTION, True)
      Const FRAME_TYPE_QUESTION As String = "Frame Type"
      Dim FrameType As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Unit", FRAME_TYPE_QUESTION, True)
      Const SASH_MAT_QUESTION As String = "Sash Material"
      Dim SashMaterial As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Unit", SASH_MAT_QUESTION, True)
      Const PANEL_STYLE_QUESTION As String = "Panel Style"
      Dim PanelStyle As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Unit", PANEL_STYLE_QUESTION, True)
      Const NUM_SASH_IN_TRANSOM_QUESTION As String = "Number of Sash in Transom Frame"
      ' Only the exact answer "2 Sash in 1 Frame" doubles the swing door transom frame total.
      Dim NumSashInTransomFrame As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Unit", NUM_SASH_IN_TRANSOM_QUESTION, True)
      Const HINGING_QUESTION As String = "Hinging"
      Dim Hinging As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Unit", HINGING_QUESTION, True)
      Const CONSTRU_TYPE_QUESTION As String = "Construction Type"
      Dim ConstrucType As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Unit", CONSTRU_TYPE_QUESTION, True)

      ' msg and Oversized stay empty unless the loose-sash size check finds an oversized sash:
      ' Oversized reflects the first sash subunit and msg the second, and both are read by the
      ' single-unit split.
      Dim msg As String = ""
      Dim Oversized As String = ""

      Dim sSeries As String = oWindow.SeriesName
      ' The series ID is the main lookup key, while the product type ID is added only for the
      ' double and triple slider tables.
      Dim iSeries As String = oWindow.SeriesID
      Dim iProd As String = oWindow.ProductTypeID
      Dim iBaseProd As String = oWindow.BaseProductTypeID

      ' Complete unit, loose frame and loose sash are the three modes that choose how FrmTotal and
      ' TotalPartAmount combine into TotalAmount.
      Dim IsCompUnit As Boolean = CSSharedFunctions.CC_IsCompleteUnit(oWindow)
      Dim IsLF As Boolean = CC_IsLooseFrame(oWindow)
      Dim IsLS As Boolean = CC_IsLooseSash(oWindow)
      ' Single Unit options
      Dim IsSUAll As Boolean = CC_IsSUAll(oWindow)
      Dim IsSUTop As Boolean = CC_IsSUTop(oWindow)
      Dim IsSUBot As Boolean = CC_IsSUBottom(oWindow)
      Dim IsSURight As Boolean = CC_IsSURight(oWindow)
      Dim IsSULeft As Boolean = CC_IsSULeft(oWindow)
      ' Loose frame takes precedence: if both IsLF and IsLS are true, only IsFrmPart is set, so
      ' the unit is priced as a frame part.
      Dim IsFrmPart As Boolean = False
      Dim IsSashPart As Boolean = False
      If IsLF Then
         IsFrmPart = True
      ElseIf IsLS Then
         IsSashPart = True
      End If

      ' All accumulators start at 0, so a lookup that is skipped contributes nothing to a sum.
      Dim WidthCharge As Single = 0
      Dim HeightCharge As Single = 0
      Dim PartCharge As Single = 0
      Dim CSSplit As Single = 0
      Dim frmTotal As Single = 0

      Dim WidthAmount As Single = 0
      Dim FrmWidthAmount As Single = 0
      Dim HeightAmount As Single = 0
      Dim InswingAmount As Single = 0
      Dim TotalPartAmount As Single = 0
      Dim TotalAmount As Single = 0

      ' IG chooses between the single-glass and insulated-glass tables in each block.
      Dim IG As Boolean
      Dim qw As Object
      Dim bCalcSP As Boolean

      ' For a swing door transom with this model, the Else is skipped and the function reaches its
      ' end without Return, so VB yields the Single default of 0.
      If IsSwingDrTrans And Model = "Match Inswing Door Profile" Then
      Else
         ' Single, double, triple and quad sliding units get no charge from this method; Exit
         ' Function returns 0.
         If IsSS Or IsDS Or IsTS Or IsQS Then
            Exit Function
         End If

         ' Without a "Sash Split" dimension, CSSplit stays 0; later tests treat 0 and 0.5 alike in
         ' several places.
         If Not oWindow.Dimensions("Sash Split") Is Nothing Then
            CSSplit = oWindow.Dimensions("Sash Split").Value
         End If

         ' A loose-sash pocket window is priced through the double-hung path by forcing both DH
         ' flags.
         If IsPWCase And IsLS Then
            IsDHCase = True
            IsDHProduct = True
         End If

         ' A width or height that differs from the CustomValue calculation flags a custom
         ' dimension. For example, width 35.5 against a calculated 36 sets CustomWidth even if the
         ' unit was not marked custom.
         If IsDHStudioSameSize Then
            ' make sure that if there is a dimension change, we flag a nonstandard
            ' size by checking the calculation
            Dim sngWidth As Single
            sngWidth = CSSharedFunctions.CustomValue("CalculateNextWidth", oCommon, oWindow)
            If oWindow.Width <> sngWidth Then CustomWidth = True
            Dim sngHeight As Single
            sngHeight = CSSharedFunctions.CustomValue("CalculateNextHeight", oCommon, oWindow)
            If oWindow.Height <> sngHeight Then CustomHgt = True
         End If

         'awning fix  NSCharge was being added when widths >= 26 in not sh 24x30
         If IsAwn AndAlso (oWindow.Width = 24 And (oWindow.Height = 30 Or oWindow.Height = 36 Or oWindow.Height = 48)) Then
            CustomHgt = False
         End If

         IG = CSSharedFunctions.CC_InsulatedGlassUnit(oWindow)

         qw = iSeries & "||" & oWindow.BaseProductTypeID

         ' This DH block covers double-hung products other than studio, transom, double slider and
         ' triple slider units, which are priced in their own blocks.
         If IsDHProduct And Not IsDHSSHS And Not IsDHSHT And Not IsDSL And Not IsTSL Then
            If IsFrmPart Then
               ' Forcing the split to 0.5 lets every loose frame that is not a sash kit take the
               ' full-frame lookup below and the sash height path at the split test further down.
               CSSplit = 0.5
            End If

            ' The full-frame amount uses attribute keys "1793" for width and "1792" for height,
            ' with an empty first argument, unlike the named tables elsewhere.
            If IsCompUnit Or (IsFrmPart And Not IsSashKit And CSSplit = 0.5) Then
               If CustomWidth Then
                  WidthAmount = DataAccess.LookupPricingAttr("", "1793", iSeries, "", iPriceBookID)
               End If
               If CustomHgt Then
                  HeightAmount = DataAccess.LookupPricingAttr("", "1792", iSeries, "", iPriceBookID)
               End If
               FrmTotal = WidthAmount + HeightAmount
            End If

            ' DHS 6/6/2010 Charge separately for DHS price
            If IsSashKit Or IsSashPart Or IsFrmPart Then ' IS DHS
               ' In VB, Single Nothing is 0, so this branch needs a split other than 0 and 0.5. In
               ' that case the listed widths (20 to 44) carry no width charge. Example: split 0.4
               ' and width 30 gives no charge, while split 0.5 and width 30 is charged.
               If CustomWidth And CSSplit <> 0.5 And CSSplit <> Nothing And Not oWindow.Width = 20 And Not oWindow.Width = 24 And
                  Not oWindow.Width = 28 And Not oWindow.Width = 30 And Not oWindow.Width = 32 And Not oWindow.Width = 34 And
                  Not oWindow.Width = 36 And Not oWindow.Width = 40 And Not oWindow.Width = 44 Then      ' Single Number in widths
                  If Not IG Then
                     WidthCharge = DataAccess.LookupPricingAttr("Non-std Width DH Sash SGL 2017", "0", iSeries, "", iPriceBookID)
                  Else
                     WidthCharge = DataAccess.LookupPricingAttr("Non-std Width DH Sash INS 2017", "0", iSeries, "", iPriceBookID)
                  End If

               ElseIf CustomWidth And (CSSplit = 0.5 Or CSSplit = Nothing) Then
                  If Not IG Then
                     WidthCharge = DataAccess.LookupPricingAttr("Non-std Width DH Sash SGL 2017", "0", iSeries, "", iPriceBookID)
                  Else
                     WidthCharge = DataAccess.LookupPricingAttr("Non-std Width DH Sash INS 2017", "0", iSeries, "", iPriceBookID)
                  End If

               End If
            End If

            ' This height test sits outside the part check, so a complete unit can also fill
            ' HeightCharge. That value does not reach the result, because a complete unit's
            ' TotalAmount is FrmTotal.
            If CustomHgt And (CSSplit = 0 Or CSSplit = 0.5) Then
               If Not IG Then
                  HeightCharge = DataAccess.LookupPricingAttr("Non-std Height DH Sash SGL 2017", "0", iSeries, "", iPriceBookID)
               Else
                  HeightCharge = DataAccess.LookupPricingAttr("Non-std Height DH Sash INS 2017", "0", iSeries, "", iPriceBookID)
               End If
            End If

            TotalPartAmount = WidthCharge + HeightCharge
         End If

         ' Determine if the sash portion of a Single Sliding, Double SHCase or CS
         ' is over a "certain" size if the sash portion is asked for
         ' or if there is a 1/2 or 1/2 split, the total part amount is over
         ' a "certain" size
         ' ONLY DO THIS IS NOT TOP OR RIGHT PART OF M*4\DH
         If IsLS And Not IsSUAll Then
            Dim subs As WindowList
            subs = oWindow.SubUnits.GetByType(SubUnitTypes.Sash)
            Dim WidthS As Single = 0
            Dim HeightS As Single = 0
            Dim WidthT As Single = 0
            Dim HeightT As Single = 0
            If subs.Count > 0 Then
               WidthS = subs(0).Width
               HeightS = subs(0).Height
            End If
            If subs.Count > 1 Then
               WidthT = subs(1).Width
               HeightT = subs(1).Height
            End If

            ' The first sash fits if it is at most 40 wide and 36 high, or at most 36 wide and 42
            ' high. Example: 38x40 fails both (40 > 36 and 38 > 36), so it is oversized.
            If Not (((WidthS <= 40 And HeightS <= 36) Or ((WidthS <= 36) And (HeightS <= 42)))) Then   ' PRICE BREAK CHANGE 4/29/2014 
               Oversized = "Oversized"
            End If
            ' The second sash is oversized beyond 40 wide or 42 high, or for pocket windows beyond
            ' 36 wide or 40 high.
            If Not IsPWCase Then
               If WidthT > 40 Or HeightT > 42 Then
                  msg = "Oversized"
               End If
            ElseIf WidthT > 36 Or HeightT > 40 Then
               msg = "Oversized"
            End If
         End If

         ' Determine the Nonstandard size amount for the frmwork if the frmwork was
         ' asked for or the Custom Total was based on a 1/2 1/2 Sash split (the
         ' frmwork is really contributing to the amount before splitting
         If IsCompUnit And Not IsSashKit Then
            TotalAmount = FrmTotal
         ElseIf IsFrmPart Then
            TotalAmount = FrmTotal - TotalPartAmount
         ElseIf IsSashPart Or IsSashKit Then
            TotalAmount = TotalPartAmount
         End If

         ' Need to determine if the Single Unit Charge applies
         ' and if there is any need to split the amount
         If IsLS Then
            If (IsSUTop And Not (Oversized = "Oversized")) Or (IsSUBot And Not (msg = "Oversized")) Then
               TotalAmount = TotalAmount / 2
            ElseIf (IsSUTop And (Oversized = "Oversized")) Or (IsSUBot And (msg = "Oversized")) Then
               TotalAmount = 0
            End If
         End If

         ' SPECIAL AMOUNT FOR MODEL XDT   12/24/09
         ' XDT -will apply to either fixed or XDT on either side - not to lams or arches 
         If IsSwingDrTrans And Not IsSGeoStat Then
            If IsCompUnit Or IsFrmPart Then
               If CustomWidth Then
                  If Not IG Then
                     WidthAmount = DataAccess.LookupPricingAttr("Non-std width XDT sgl 2017", "0", iSeries, "", iPriceBookID)
                  Else   ' IG
                     WidthAmount = DataAccess.LookupPricingAttr("Non-std width XDT ins 2017", "0", iSeries, "", iPriceBookID)
                  End If
               End If
               If CustomHgt Then
                  If Not IG Then
                     HeightAmount = DataAccess.LookupPricingAttr("Non-std height XDT sgl 2017", "0", iSeries, "", iPriceBookID)
                  Else   'IG
                     HeightAmount = DataAccess.LookupPricingAttr("Non-std height XDT ins 2017", "0", iSeries, "", iPriceBookID)
                  End If
               End If

               FrmTotal = WidthAmount + HeightAmount

               ' instead of reprogramming this into the Window object
               ' this is a patch for special qty of sash being 2
               ' if 2 sash in a transom frame, charge double price.  The single
               ' price is on an individual basis

               If NumSashInTransomFrame = "2 Sash in 1 Frame" Then
                  ' Example: width 15 plus height 10 gives 25, doubled to 50 for two sash in one
                  ' frame.
                  FrmTotal = (FrmTotal * 2)
               End If

               TotalAmount = FrmTotal
            End If
         End If


         '12/2/11
         ' Double Sliders and Triple Sliders ready to use the Slider logic.
         If IsDSL Or IsTSL Then
            If IsCompUnit Or IsFrmPart Then
               If CustomWidth Then
                  ' Single glass uses one table whatever the mode; insulated glass splits into the
                  ' complete-unit table and the frame-only table.
                  If Not IG Then
                     WidthAmount = DataAccess.LookupPricingAttr("Non-std Width SL-TSL sgl glass 2017", "0", iProd, iSeries, iPriceBookID)
                  ElseIf Not IsFrmPart Then
                     WidthAmount = DataAccess.LookupPricingAttr("Non-std Width SL-TSL ins glass 2017", "0", iProd, iSeries, iPriceBookID)
                  ElseIf IsFrmPart Then
                     WidthAmount = DataAccess.LookupPricingAttr("Non-std Width SL-TSL frame only 2017", "0", iProd, iSeries, iPriceBookID)
                  End If
               End If
               If CustomHgt Then
                  If Not IG Then
                     HeightAmount = DataAccess.LookupPricingAttr("Non-std Height SL-TSL sgl glass 2017", "0", iProd, iSeries, iPriceBookID)
                  ElseIf Not IsFrmPart Then
                     HeightAmount = DataAccess.LookupPricingAttr("Non-std Height SL-TSL ins glass 2017", "0", iProd, iSeries, iPriceBookID)
                  ElseIf IsFrmPart Then
                     HeightAmount = DataAccess.LookupPricingAttr("Non-std Height SL-TSL frame only 2017", "0", iProd, iSeries, iPriceBookID)
                  End If
               End If

               FrmTotal = WidthAmount + HeightAmount
            End If
            ' Width and height read the same sash table, so a unit custom in both dimensions is
            ' charged twice that value.
            If IsSashPart Or IsFrmPart Then
               ' Need to evaluate Non standard pricing for Sash portion
               If CustomWidth Then
                  WidthAmount = DataAccess.LookupPricingAttr("Non-std size SL sash 2017", "0", iSeries, "", iPriceBookID)
               End If
               If CustomHgt Then
                  HeightAmount = DataAccess.LookupPricingAttr("Non-std size SL sash 2017", "0", iSeries, "", iPriceBookID)
               End If

               TotalPartAmount = WidthAmount + HeightAmount
            End If
            ' Example: a sash portion of 30 becomes 15 for a left or right single unit, or 60 for
            ' a triple slider with "All".
            If IsSULeft Or IsSURight Then
               TotalPartAmount = TotalPartAmount / 2
            ElseIf IsTSL And IsSUAll Then
               TotalPartAmount = TotalPartAmount * 2
            End If
            ' Need to determine if the Single Unit Charge applies
            ' and if there is any need to split the amount
            If IsCompUnit And Not IsSashKit Then
               TotalAmount = FrmTotal
            ElseIf IsFrmPart Then
               TotalAmount = FrmTotal - TotalPartAmount
            ElseIf IsSashPart Or IsSashKit Then
               TotalAmount = TotalPartAmount
            End If
         End If

         'DHS - DHT 
         If IsDHSSHS Or IsDHSHT Or IsDHBay And IsDHSHStB Then
            If IsCompUnit Then
               ' One custom dimension stores the "Width or Height" table in WidthAmount, while
               ' both custom dimensions store the "Width and Height" table in HeightAmount
               ' instead. A bay studio that is neither DHS nor DHT matches neither table.
               If (CustomWidth And Not CustomHgt) Or (Not CustomWidth And CustomHgt) Then
                  If IsDHSSHS Then
                     WidthAmount = DataAccess.LookupPricingAttr("Non-std Width or Height DHS 2017", "0", iSeries, "", iPriceBookID)

                  ElseIf IsDHSHT Then
                     WidthAmount = DataAccess.LookupPricingAttr("Non-std Width or Height DHT 2017", "0", iSeries, "", iPriceBookID)

                  End If
               End If
               If CustomWidth And CustomHgt Then
                  If IsDHSSHS Then
                     HeightAmount = DataAccess.LookupPricingAttr("Non-std Width and Height DHS 2017", "0", iSeries, "", iPriceBookID)
                  ElseIf IsDHSHT Then
                     HeightAmount = DataAccess.LookupPricingAttr("Non-std Width and Height DHT 2017", "0", iSeries, "", iPriceBookID)
                  End If
               End If
            End If
            ' This runs for every mode, so the totals set for a complete unit carry into FrmTotal
            ' even when the frame-only step below does not replace them.
            FrmTotal = WidthAmount + HeightAmount
            If IsFrmPart Then ' LOOSE FRAME - DHTRANSOM FRAME ONLY PRICE
               If CustomWidth Then
                  WidthAmount = DataAccess.LookupPricingAttr("Non-std Height Width DHS-DHT frame only 2017", "0", iSeries, "", iPriceBookID)
               End If
               If CustomHgt Then
                  WidthAmount = DataAccess.LookupPricingAttr("Non-std Height Width DHS-DHT frame only 2017", "0", iSeries, "", iPriceBookID)
               End If
               FrmTotal = WidthAmount + HeightAmount
            End If

            ' bCalcSP is set True only here. A loose studio sash whose first sash is under 44.5
            ' wide or under 41.25 high gets no sash charge unless it is Magnum or Majesta profile;
            ' for example, a 40x45 sash is skipped.
            If IsSashPart Or IsFrmPart Then
               bCalcSP = True
               If IsDHSSHS Then
                  Dim WidthS As Single = 0
                  Dim HeightS As Single = 0
                  Dim subs As WindowList
                  subs = oWindow.SubUnits.GetByType(SubUnitTypes.Sash)
                  If subs.Count > 0 Then
                     WidthS = subs(0).Width
                     HeightS = subs(0).Height
                  End If
                  '01/06/2012- 44.5 AND 41.25 
                  ' RESPECTIVELY 
                  If IsLS AndAlso (IsDHSSHS And (WidthS < 44.5 Or HeightS < 41.25) And Not IsMagnum And Not (Model = "Match Majesta Profile")) Then
                     bCalcSP = False
                  End If
               End If
               If CustomWidth And bCalcSP Then
                  WidthAmount = DataAccess.LookupPricingAttr("Non-std size DHS\DHT SASH 2017", "0", iSeries, "", iPriceBookID)
               End If

               If CustomHgt And bCalcSP Then
                  HeightAmount = DataAccess.LookupPricingAttr("Non-std size DHS\DHT SASH 2017", "0", iSeries, "", iPriceBookID)
               End If

               TotalPartAmount = WidthAmount + HeightAmount
            End If

            ' Need to determine if the Single Unit Charge applies
            ' and if there is any need to split the amount
            If IsCompUnit Then
               TotalAmount = FrmTotal
            ElseIf IsFrmPart Then
               TotalAmount = FrmTotal - TotalPartAmount
               ' Only this block clamps a negative loose-frame amount to 0.
               If TotalAmount < 0 Then TotalAmount = 0
            ElseIf IsSashPart Then
               TotalAmount = TotalPartAmount
            End If
         End If

         ' Charge Non-std Size charge for Special Inswing CS units
         If IsInsCas Or IsInsFCas Then
            If IsCompUnit Or IsFrmPart Then
               If CustomWidth And Not IsInswCSprcedAsCS And Not IsInsFCas And Not IsStatInswgCSprcedAsPict Then
                  ' Not Inswg CS priced as CS (not Inswing, French in CSI)
                  If Not IG Then
                     WidthAmount = DataAccess.LookupPricingAttr("Non-std Height Width CS-AW-PW-CST sgl glass 2017", "0", iSeries, "", iPriceBookID)
                  ElseIf Not IsFrmPart Then
                     WidthAmount = DataAccess.LookupPricingAttr("Non-std Height Width CS-AW-PW-CST ins glass 2017", "0", iSeries, "", iPriceBookID)
                  ElseIf IsFrmPart Then
                     WidthAmount = DataAccess.LookupPricingAttr("Non-std Height Width CS-AW-PW-CST frame only 2017", "0", iSeries, "", iPriceBookID)
                  End If
               End If
               If CustomWidth And IsInswCSprcedAsCS And oWindow.Width <> 16 _
                  And oWindow.Width <> 20 And oWindow.Width <> 24 _
                  And oWindow.Width <> 30 And oWindow.Width <> 36 Then
                  ' Inswg CS priced as CS (not Inswing, French in CSI)
                  If Not IG Then
                     WidthAmount = DataAccess.LookupPricingAttr("Non-std Height Width CS-AW-PW-CST sgl glass 2017", "0", iSeries, "", iPriceBookID)
                  ElseIf Not IsFrmPart Then
                     WidthAmount = DataAccess.LookupPricingAttr("Non-std Height Width CS-AW-PW-CST ins glass 2017", "0", iSeries, "", iPriceBookID)
                  ElseIf IsFrmPart Then
                     WidthAmount = DataAccess.LookupPricingAttr("Non-std Height Width CS-AW-PW-CST frame only 2017", "0", iSeries, "", iPriceBookID)
                  End If

               End If
               If CustomWidth And IsInsFCas And oWindow.Width <> 72 Then
                  ' Inswg FCS priced as CS (not Inswing, French in CSI)

                  If Not IG Then
                     WidthAmount = DataAccess.LookupPricingAttr("Non-std Height Width CS-AW-PW-CST sgl glass 2017", "0", iSeries, "", iPriceBookID)
                  ElseIf Not IsFrmPart Then
                     WidthAmount = DataAccess.LookupPricingAttr("Non-std Height Width CS-AW-PW-CST ins glass 2017", "0", iSeries, "", iPriceBookID)
                  ElseIf IsFrmPart Then
                     WidthAmount = DataAccess.LookupPricingAttr("Non-std Height Width CS-AW-PW-CST frame only 2017", "0", iSeries, "", iPriceBookID)
                  End If

               End If

               ' bCalcSP is reset here, so no earlier value carries over. Height is charged when
               ' it is off the 6-inch list from 24 to 72, or when the unit is over 30 wide and
               ' under 36 high. Example: 34x33 is charged by the second rule, while 24x42 is not
               ' charged.
               If CustomHgt And Not IsInsFCas And Not IsStatInswgCSprcedAsPict Then
                  bCalcSP = False
                  If oWindow.Height <> 24 And oWindow.Height <> 30 And oWindow.Height <> 36 _
                     And oWindow.Height <> 42 And oWindow.Height <> 48 And oWindow.Height <> 54 _
                     And oWindow.Height <> 60 And oWindow.Height <> 66 And oWindow.Height <> 72 Then
                     bCalcSP = True
                  End If
                  If oWindow.Width > 30 And oWindow.Height < 36 And CustomHgt Then
                     bCalcSP = True
                  End If
                  If bCalcSP Then
                     If Not IG Then
                        HeightAmount = DataAccess.LookupPricingAttr("Non-std Height Width CS-AW-PW-CST sgl glass 2017", "0", iSeries, "", iPriceBookID)
                     ElseIf Not IsFrmPart Then
                        HeightAmount = DataAccess.LookupPricingAttr("Non-std Height Width CS-AW-PW-CST ins glass 2017", "0", iSeries, "", iPriceBookID)
                     ElseIf IsFrmPart Then
                        HeightAmount = DataAccess.LookupPricingAttr("Non-std Height Width CS-AW-PW-CST frame only 2017", "0", iSeries, "", iPriceBookID)
                     End If
                  End If
               End If

               FrmTotal = WidthAmount + HeightAmount

               ' French inswing height uses the same 24 to 72 list of exempt heights, and
               ' overwrites HeightAmount.
               If CustomHgt And IsInsFCas Then
                  If oWindow.Height <> 24 And oWindow.Height <> 30 And oWindow.Height <> 36 _
                     And oWindow.Height <> 42 And oWindow.Height <> 48 And oWindow.Height <> 54 _
                     And oWindow.Height <> 60 And oWindow.Height <> 66 And oWindow.Height <> 72 Then
                     If Not IG Then
                        HeightAmount = DataAccess.LookupPricingAttr("Non-std Height Width CS-AW-PW-CST sgl glass 2017", "0", iSeries, "", iPriceBookID)
                     ElseIf Not IsFrmPart Then
                        HeightAmount = DataAccess.LookupPricingAttr("Non-std Height Width CS-AW-PW-CST ins glass 2017", "0", iSeries, "", iPriceBookID)
                     ElseIf IsFrmPart Then
                        HeightAmount = DataAccess.LookupPricingAttr("Non-std Height Width CS-AW-PW-CST frame only 2017", "0", iSeries, "", iPriceBookID)
                     End If

                  End If
               End If

               ' FrmTotal is recomputed so that it includes the French height amount set just
               ' above.
               FrmTotal = WidthAmount + HeightAmount

               '  FCA's are double the amount for ea panel is priced on an individual basis
               If IsInsFCas Then
                  If IsCompUnit Or IsLF Then
                     ' Example: 12 + 8 = 20 becomes 40 for a French inswing unit, because each
                     ' panel is priced on its own.
                     FrmTotal = FrmTotal * 2
                  ElseIf IsLS And IsSUAll Then
                     TotalAmount = TotalAmount * 2
                  End If
               End If

               ' Non-std Size charge for Special Inswing Casements from the Pricing Lookup
               If IsInsCas And CustomWidth And oWindow.Width <= 24.5 Then
                  InswingAmount = DataAccess.LookupPricingAttr("Non-std Size Inswing Casement 2017", "0", PricingLookupQuestion, "", iPriceBookID)
               ElseIf IsInsCas And CustomHgt And oWindow.Width <= 24.5 Then
                  InswingAmount = DataAccess.LookupPricingAttr("Non-std Size Inswing Casement 2017", "0", PricingLookupQuestion, "", iPriceBookID)
               ElseIf IsInsFCas And CustomHgt And Not IsInswCSprcedAsCS And Not oWindow.Height = 36 And Not oWindow.Height = 42 _
                  And Not oWindow.Height = 48 And Not oWindow.Height = 54 And Not oWindow.Height = 60 _
                  And Not oWindow.Height = 66 And Not oWindow.Height = 72 Then
                  InswingAmount = DataAccess.LookupPricingAttr("Non-std Size Inswing Casement 2017", "0", PricingLookupQuestion, "", iPriceBookID)
               ElseIf IsInsFCas And Not IsInswCSprcedAsCS And CustomWidth And Not oWindow.Width = 72 Then
                  InswingAmount = DataAccess.LookupPricingAttr("Non-std Size Inswing Casement 2017", "0", PricingLookupQuestion, "", iPriceBookID)
               End If

               FrmTotal = FrmTotal + InswingAmount

            End If
            ' Inswing sash portions use the CS sash table for each custom dimension, and the "All"
            ' loose sash doubles the result; stationary units priced as pictures have no sash
            ' portion.
            If (IsSashPart Or IsFrmPart) And Not IsStatInswgCSprcedAsPict Then
               ' Need to evaluate Non standard pricing for Sash portion
               If CustomWidth Then
                  WidthAmount = DataAccess.LookupPricingAttr("Non-std size CS SASH 2017", "0", iSeries, "", iPriceBookID)
               End If

               If CustomHgt Then
                  HeightAmount = DataAccess.LookupPricingAttr("Non-std size CS SASH 2017", "0", iSeries, "", iPriceBookID)
               End If

               TotalPartAmount = WidthAmount + HeightAmount
               If IsLS And IsSUAll Then
                  TotalPartAmount = TotalPartAmount * 2
               End If

            End If

            ' Need to determine if the Single Unit Charge applies
            ' and if there is any need to split the amount
            If IsCompUnit Then
               TotalAmount = FrmTotal
            ElseIf IsFrmPart Then
               TotalAmount = FrmTotal - TotalPartAmount
            ElseIf IsSashPart Then
               TotalAmount = TotalPartAmount
            End If
         End If

         ' Charge Non-std Size charge  for Special Fcas
         If IsCas Or IsAwn Or IsCasAwnPict Or IsCasAwnTransom Or IsFCas Or IsCasementBay Or IsCasementBow Then
            If IsCompUnit Or IsFrmPart Then
               If CustomWidth Then
                  ' Single glass uses one table in every mode. Insulated French casements are
                  ' exempt at widths 40, 48, 60 and 72, and insulated loose frames use the
                  ' frame-only table.
                  If Not IG Then
                     WidthAmount = DataAccess.LookupPricingAttr("Non-std Height Width CS-AW-PW-CST sgl glass 2017", "0", iSeries, "", iPriceBookID)
                  ElseIf Not IsFrmPart And Not IsFCas Then
                     WidthAmount = DataAccess.LookupPricingAttr("Non-std Height Width CS-AW-PW-CST ins glass 2017", "0", iSeries, "", iPriceBookID)
                  ElseIf Not IsFrmPart And IsFCas And Not oWindow.Width = 40 And Not oWindow.Width = 48 _
                     And Not oWindow.Width = 60 And Not oWindow.Width = 72 Then
                     WidthAmount = DataAccess.LookupPricingAttr("Non-std Height Width CS-AW-PW-CST ins glass 2017", "0", iSeries, "", iPriceBookID)

                  ElseIf IsFrmPart Then
                     WidthAmount = DataAccess.LookupPricingAttr("Non-std Height Width CS-AW-PW-CST frame only 2017", "0", iSeries, "", iPriceBookID)
                  End If
               End If

               If CustomHgt Then
                  If Not IsFCas Then
                     If Not IG Then
                        HeightAmount = DataAccess.LookupPricingAttr("Non-std Height Width CS-AW-PW-CST sgl glass 2017", "0", iSeries, "", iPriceBookID)
                     ElseIf Not IsFrmPart Then
                        HeightAmount = DataAccess.LookupPricingAttr("Non-std Height Width CS-AW-PW-CST ins glass 2017", "0", iSeries, "", iPriceBookID)
                     ElseIf IsFrmPart Then
                        HeightAmount = DataAccess.LookupPricingAttr("Non-std Height Width CS-AW-PW-CST frame only 2017", "0", iSeries, "", iPriceBookID)
                     End If
                  ElseIf IsFCas And oWindow.Height <> 66 And oWindow.Height <> 72 Then
                     If Not IG Then
                        HeightAmount = DataAccess.LookupPricingAttr("Non-std Height Width CS-AW-PW-CST sgl glass 2017", "0", iSeries, "", iPriceBookID)
                     Else
                        HeightAmount = DataAccess.LookupPricingAttr("Non-std Height Width CS-AW-PW-CST ins glass 2017", "0", iSeries, "", iPriceBookID)
                     End If
                  End If
               End If

               FrmTotal = WidthAmount + HeightAmount

               ' 6/2/11 FCAs are double the amount for ea panel is priced on an individual basis
               If IsFCas Then
                  ' Unlike the inswing block, French casements are doubled both as complete units
                  ' and as loose frames.
                  FrmTotal = FrmTotal * 2
               End If
            End If

            ' Sash portion from the CS sash table; here there is no single-unit doubling.
            If IsSashPart Or IsFrmPart Then
               ' Need to evaluate Non standard pricing for Sash portion
               If CustomWidth Then
                  WidthAmount = DataAccess.LookupPricingAttr("Non-std size CS SASH 2017", "0", iSeries, "", iPriceBookID)
               End If

               If CustomHgt Then
                  HeightAmount = DataAccess.LookupPricingAttr("Non-std size CS SASH 2017", "0", iSeries, "", iPriceBookID)
               End If

               TotalPartAmount = WidthAmount + HeightAmount

            End If

            ' Need to determine if the Single Unit Charge applies
            ' and if there is any need to split the amount
            If IsCompUnit Then
               TotalAmount = FrmTotal
            ElseIf IsFrmPart Then
               TotalAmount = FrmTotal - TotalPartAmount
            ElseIf IsSashPart Then
               TotalAmount = TotalPartAmount
            End If
         End If

         ' Approved octagon vents are exempt, so any amount computed above is discarded.
         If OctagonVent Then
            TotalAmount = 0
         End If


         ' Reached only in the Else path, so the excluded swing door transom model and sliding
         ' units never return through here.
         Return TotalAmount
      End If
   End Function

#End Region

#End Region

End Class
