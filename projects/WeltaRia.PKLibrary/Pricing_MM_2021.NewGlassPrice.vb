' Computes the glass price of one sub unit as the sum of price lines read from AttrPricing under
' package 1705 and the root unit's price book. The method first reads frame-level answers from the
' root window and pane-level answers from the sub unit. It reduces them to short codes for glass
' kind, shape class, tempering, coating modifier, base thickness, size band and item type, and
' joins these into price codes. Every glazed sub unit gets a base line. Surcharges for triple
' glazing, low iron, solar Low-E, ThermaPlus, tint, patterns, spandrel, coatings, spacers, high
' altitude and crating are added only when their conditions hold. Each line is scaled by the
' billed square footage unless its row is marked FLAT ADD.
Imports ZALDETIA.DataServices.DSLookUp
Imports ZALDETIA.DataServices.DataController

Partial Public Class Pricing_MM_2021
    Inherits VSAPKLibrary

    ''' <summary>
    ''' Returns the summed glass price for oGlassSU, or 0 when it carries no glass. oCommon is only
    ''' passed to the base-thickness calculation, and every line is looked up through oGlassSU using
    ''' the price book of the root unit's library object.
    ''' </summary>
    Private Function NewGlassPrice(ByVal oCommon As VSACommon, ByVal oGlassSU As Window) As Single

        ' Climb to the topmost parent window. Glazing, other glass, thickness, spacer, coating,
        ' grille and high-altitude answers are read from this root, while pane answers, shape and
        ' size come from oGlassSU. A sub unit with no parent is its own root.
        Dim oGlass As Window = oGlassSU
        Do While oGlass.ParentWindow IsNot Nothing
            oGlass = oGlass.ParentWindow
        Loop

        'Quit this if the sub unit does not include glass
        Dim bIsMulledUnit As Boolean = CSSharedFunctions.CC_IsSubUnitIncludedGlass(oGlassSU)

        ' A sub unit without glass costs nothing, so none of the lookups below run.
        If Not bIsMulledUnit Then
            Return 0.0!
        End If

        ' The same price book ID is passed to every lookup and every flag query below, so all
        ' lines of one sub unit come from one book.
        Dim iPriceBookID As Integer = GetPriceBookID(oGlass.LibraryObject)

        Dim sSQL As String
        Dim oData As DataTable
        Dim sGroupID As String
        Dim sSizeGroupID As String
        Dim sPKG As String
        Dim sPrice As Single
        Dim sSubTotal As Single
        Dim bFlatAdd As Boolean

        Dim sWidth As Single
        Dim sHeight As Single
        Dim sMSQ As Single

        Dim sGrilleType As String
        Dim sBarSize As String

        Dim sBackEndGlazing As String
        Dim sBackEndOtherGlass As String
        Dim sBackEndGlassType As String
        Dim sBackEndGlassAtt As String
        Dim sBackEndGlassPattern As String
        Dim sSpandrelType As String
        Dim sTint As String
        Dim sLaminatePane As String
        Dim sBackEndSingleGlazedLowE As String
        Dim sBackEndEngineeredGlass As String
        Dim sBackEndTempered As String
        Dim sBackEndGlassThickness As String
        Dim sBackEndGlassSpacer As String
        Dim sBackEndNeatCoating As String
        Dim sBackEndHighAltitude As String

        Dim sSDT As String
        Dim sItmType As String
        Dim sNGI As String
        Dim sGlazing As String
        Dim sAccess As String
        Dim sSplitOption As String
        Dim sPGSMod As String
        Dim sThermaGroupID As String

        ' bTDL is set by laminated glass or by a 5.7 or 8.0 base thickness, and it only chooses
        ' the 2-inch area rounding step.
        Dim bTDL As Boolean
        Dim bHAGLS As Boolean
        Dim bThermaPlus As Boolean
        Dim bRdcTherma As Boolean
        Dim bLowIron As Boolean

        Dim bLoose As Boolean
        Dim bStandAloneSU As Boolean
        Dim bTiltSlide As Boolean
        Dim bEXT As Boolean
        Dim bPivotDoor As Boolean
        Dim bTeutonic As Boolean
        Dim bSDD As Boolean
        Dim bFoldingDoor As Boolean
        Dim bLandS As Boolean
        Dim bML As Boolean
        Dim bCustomSize As Boolean
        Dim bHeritage As Boolean
        Dim bClassic As Boolean
        Dim bUltra As Boolean
        Dim bAwning As Boolean
        Dim bCasement As Boolean
        Dim bFrenchCasement As Boolean
        Dim bCSAPicture As Boolean
        Dim BCSTransom As Boolean
        Dim bCasementBay As Boolean
        Dim bCasementBow As Boolean
        Dim b118ThickDBL As Boolean

        ' Package code used as the GroupID of every AttrPricing row this method reads.
        sPKG = "1705"
        oData = Nothing
        sSubTotal = 0.0!
        sPrice = 0.0!
        ' This start value never reaches a price, because one of the two area branches below
        ' always replaces it.
        sMSQ = 0.01!
        sGroupID = ""
        sSizeGroupID = ""
        sNGI = ""
        sGlazing = ""
        sAccess = ""
        sSplitOption = ""
        sPGSMod = ""
        sSDT = ""
        sItmType = ""
        bFlatAdd = False
        bHAGLS = False
        bTDL = False
        bThermaPlus = False

        ' Unit-type flags that choose the item type code (LSE, ADD2 or ADD), the cascade suffix
        ' and the size-band and low-iron exclusions.
        bLoose = CSSharedFunctions.CC_IsLooseGlass(oGlass)
        bStandAloneSU = CSSharedFunctions.CC_IsStandAloneComponentPartsGlass(oGlass)
        bTiltSlide = CSSharedFunctions.CC_IsTiltSlideDoor(oGlass)
        bEXT = CSSharedFunctions.CC_IsExteriorDoor(oGlass)
        bPivotDoor = False
        ' A pivot door counts only when it is not also a VistaLuxeAL unit.
        If CSSharedFunctions.CC_IsPivotDoor(oGlass) And Not CSSharedFunctions.CC_IsVistaLuxeAL(oGlass) Then
            bPivotDoor = True
        End If
        bTeutonic = CSSharedFunctions.CC_IsTeutonicEntranceDoor(oGlass)
        bSDD = CSSharedFunctions.CC_IsSlidingDoor(oGlass)
        bFoldingDoor = CSSharedFunctions.CC_IsFoldingDoor(oGlass)
        bLandS = CSSharedFunctions.CC_IsLiftandSlide(oGlass)
        bML = CSSharedFunctions.CC_IsMultiSlide(oGlass)
        bCustomSize = CSSharedFunctions.CC_IsCustomSizeUnit(oGlass)
        bHeritage = CSSharedFunctions.CC_IsHeritage(oGlass)
        bClassic = CSSharedFunctions.CC_IsClassic(oGlass)
        bUltra = CSSharedFunctions.CC_IsUltra(oGlass)
        bAwning = CSSharedFunctions.CC_IsAwning(oGlass)
        bCasement = CSSharedFunctions.CC_IsCasement(oGlass)
        bFrenchCasement = CSSharedFunctions.CC_IsFrenchCasement(oGlass)
        bCSAPicture = CSSharedFunctions.CC_IsCasementAwningPicture(oGlass)
        BCSTransom = CSSharedFunctions.CC_IsCasementAwningTransom(oGlass)
        bCasementBay = CSSharedFunctions.CC_IsCasementBay(oGlass)
        bCasementBow = CSSharedFunctions.CC_IsCasementBow(oGlass)
        b118ThickDBL = CSSharedFunctions.CC_Is118ThickDBL(oGlass)

        ' The last argument is an empty default, so the Contains and equality tests below simply
        ' fail to match when it comes back.
        sBackEndGlazing = CSSharedFunctions.GetQuestionCurrentBackEndValue(oGlass, "Glass", "Glass", True, "")
        sBackEndOtherGlass = CSSharedFunctions.GetQuestionCurrentBackEndValue(oGlass, "Glass", "Other Glass", True, "")

        sBackEndHighAltitude = CSSharedFunctions.GetQuestionCurrentBackEndValue(oGlass, "Glass", "High Altitude", True, "")

        ' These answers come from oGlassSU rather than the root, so sibling sub units of one
        ' mulled unit can differ in glass type, pattern, tint, Low-E and tempering.
        sBackEndGlassType = CSSharedFunctions.GetQuestionCurrentBackEndValue(oGlassSU, "Glass", "Glass Type", True, "")
        sBackEndGlassAtt = CSSharedFunctions.GetQuestionCurrentBackEndValue(oGlassSU, "Glass", "Obscure / Opaque Glass", True, "")
        sBackEndGlassPattern = CSSharedFunctions.GetQuestionCurrentBackEndValue(oGlassSU, "Glass", "Glass Pattern", True, "")
        sSpandrelType = CSSharedFunctions.GetQuestionCurrentBackEndValue(oGlassSU, "Glass", "Spandrel Type", True, "")
        sTint = CSSharedFunctions.GetQuestionCurrentBackEndValue(oGlassSU, "Glass", "Laminate Color / Glass Tint", True, "")
        sLaminatePane = CSSharedFunctions.GetQuestionCurrentBackEndValue(oGlassSU, "Glass", "Laminate which Pane", True, "")
        sBackEndSingleGlazedLowE = CSSharedFunctions.GetQuestionCurrentBackEndValue(oGlassSU, "Glass", "Single Glazed Low-E Coating", True, "")
        sBackEndEngineeredGlass = CSSharedFunctions.GetQuestionCurrentBackEndValue(oGlassSU, "Glass", "Engineered Glass", False, "")

        sBackEndTempered = CSSharedFunctions.GetQuestionCurrentBackEndValue(oGlassSU, "Glass", "Tempered", True, "")
        sBackEndGlassThickness = CSSharedFunctions.GetQuestionCurrentBackEndValue(oGlass, "Glass", "Glass Thickness", True, "")
        sBackEndGlassSpacer = CSSharedFunctions.GetQuestionCurrentBackEndValue(oGlass, "Glass", "Glass Spacer", True, "")
        sBackEndNeatCoating = CSSharedFunctions.GetQuestionCurrentBackEndValue(oGlass, "Glass", "Glass Preserve / Neat+ Coating", True, "")
        ' Bar size only matters in the low-iron test, together with the grille type.
        sBarSize = CSSharedFunctions.GetQuestionCurrentBackEndValue(oGlass.Grilleapp.Questions("Bar Size"), True, "")

        sGrilleType = ""
        ' Any grille code other than 0, 5, 10, 15 or 20 leaves sGrilleType empty, which just fails
        ' the GIA test in the low-iron check.
        If oGlass.Grilleapp.GAI = 0 Then
            sGrilleType = "None"
        ElseIf oGlass.Grilleapp.GAI = 5 Then
            sGrilleType = "Wood Removable Grille"
        ElseIf oGlass.Grilleapp.GAI = 15 Then
            sGrilleType = "PDL"
        ElseIf oGlass.Grilleapp.GAI = 10 Then
            sGrilleType = "GIA"
        ElseIf oGlass.Grilleapp.GAI = 20 Then
            sGrilleType = "TDL"
        End If
        ' Width and height in inches, taken to four decimals, drive the area, the low-iron size
        ' window and the crate thresholds.
        sWidth = SharedLibrary.MathHelpers.Round(oGlassSU.Width, 0.0001, TormeVex.GeneralMath.RoundDirection.Nearest)
        sHeight = SharedLibrary.MathHelpers.Round(oGlassSU.Height, 0.0001, TormeVex.GeneralMath.RoundDirection.Nearest)

        ' ThermaPlus is recognised in either glazing answer, written with or without the space. It
        ' adds its own surcharge and rules out low iron.
        If sBackEndGlazing.Contains("ThermaPlus") Or sBackEndOtherGlass.Contains("ThermaPlus") Or sBackEndGlazing.Contains("Therma Plus") Or sBackEndOtherGlass.Contains("Therma Plus") Then bThermaPlus = True

        ' Precedence is laminated glass type first, then No Glass, Single, Triple, and DBL for
        ' everything else. The quarter-inch laminate maps to Lami20, and any other laminated type
        ' becomes the code verbatim.
        If sBackEndGlassType.Contains("Lami") Then
            bTDL = True
            If sBackEndGlassType = "1/4"" Laminated" Then
                sNGI = "Lami20"
            Else
                sNGI = sBackEndGlassType
            End If
        ElseIf sBackEndGlassThickness.Contains("No Glass") Or sBackEndGlazing.Contains("No Glass") Then
            sNGI = "NOGLS"
        ElseIf sBackEndGlassThickness = "Single Glazed" Or sBackEndGlazing = "Single Glazed" Then
            sNGI = "SGL"
        ElseIf sBackEndGlassThickness = "Triple Glazed" Then
            sNGI = "TPL"
        Else
            sNGI = "DBL"
        End If

        ' Shape class: RECT for rectangles, GEO for the listed geometric shapes, and RAD for every
        ' other shape.
        If oGlassSU.Shape = WindowTypes.Rectangular Then
            sGlazing = "RECT"
        ElseIf oGlassSU.Shape = WindowTypes.ARCHTOP Or oGlassSU.Shape = WindowTypes.Circular Or oGlassSU.Shape = WindowTypes.Oval Or oGlassSU.Shape = WindowTypes.SEMICIRCULAR Or oGlassSU.Shape = WindowTypes.RIGHTDIAMOND Or oGlassSU.Shape = WindowTypes.NINETYDEGDIAMOND Or oGlassSU.Shape = WindowTypes.SINGLEARCH Or oGlassSU.Shape = WindowTypes.SQUARE Or oGlassSU.Shape = WindowTypes.Trapezoid Or oGlassSU.Shape = WindowTypes.ThirtySixtyNinetyDegTriangle Or oGlassSU.Shape = WindowTypes.LEFTDIAMOND Or oGlassSU.Shape = WindowTypes.Triangular Then
            sGlazing = "GEO"
        Else
            sGlazing = "RAD"
        End If

        ' Tempering yields two codes. sAccess keeps inside-pane (TEI) and outside-pane (TEO) apart
        ' for the base code, while sSplitOption folds both into TE for the ThermaPlus, pattern and
        ' spandrel lookups. A blank answer counts as annealed.
        If sBackEndTempered = "No" Or sBackEndTempered = "" Then
            sAccess = "ANN"
            sSplitOption = "ANN"
        ElseIf sBackEndTempered.Contains("Inside Pane") Then
            sAccess = "TEI"
            sSplitOption = "TE"
        ElseIf sBackEndTempered.Contains("Outside Pane") Then
            sAccess = "TEO"
            sSplitOption = "TE"
        Else
            sAccess = "TE"
            sSplitOption = "TE"
        End If

        ' Coating modifier for the base code. Pattern 62 is tested before tint, so a single-glazed
        ' Pattern 62 pane in bronze gets P62. Insulated or plain Single Glazed gives CLEAR, and
        ' any other glazing answer, the Low-E names included, gives LOE.
        If sBackEndGlazing = "Single Glazed" And sBackEndGlassPattern = "Pattern 62" Then
            sPGSMod = "P62"
        ElseIf sBackEndGlazing = "Single Glazed" And (sBackEndGlassType = "Bronze" Or sBackEndGlassType = "Grey" Or sBackEndGlassType = "Green") Then
            sPGSMod = "TINT"
        ElseIf sBackEndGlazing = "Insulated" Or sBackEndGlazing = "Single Glazed" Then
            sPGSMod = "CLEAR"
        Else
            sPGSMod = "LOE"
        End If

        '(Glass Pricing) Base and Multiplier Thickness
        sSDT = CSSharedFunctions.CustomString("CalculateGlassBaseThickness", oCommon, oGlassSU)
        ' Normalise base thickness to the Attr1 keys: 3 and 3.1 become 3.0, 4.7 is priced as 5.7,
        ' and 8 becomes 8.0. Other values pass through unchanged.
        If sSDT = "3.1" Or sSDT = "3" Then
            sSDT = "3.0"
        ElseIf sSDT = "4.7" Then
            sSDT = "5.7"
        ElseIf sSDT = "8" Then
            sSDT = "8.0"
        End If

        ' As with laminated glass, these thicknesses switch the area to 2-inch rounding.
        Select Case sSDT
            Case "4.7", "5.7", "8.0"
                bTDL = True
        End Select

        '(Glass Pricing)
        'Total Square Footage Pricing deals with true Fractions:
        If Not bTDL Then
            ' Each side is rounded up to the next whole inch (2 inches when bTDL) before
            ' multiplying, then divided by 144 for square feet. For example, 30.2 x 40.7 gives 31
            ' x 41 = 1271 / 144 = 8.826, and with bTDL it gives 32 x 42 = 1344 / 144 = 9.333.
            sMSQ = TormeVex.GeneralMath.Round(sWidth, 1.0F, TormeVex.GeneralMath.RoundDirection.Up) * TormeVex.GeneralMath.Round(sHeight, 1.0F, TormeVex.GeneralMath.RoundDirection.Up) / 144
        Else
            sMSQ = TormeVex.GeneralMath.Round(sWidth, 2.0F, TormeVex.GeneralMath.RoundDirection.Up) * TormeVex.GeneralMath.Round(sHeight, 2.0F, TormeVex.GeneralMath.RoundDirection.Up) / 144
        End If
        ' Minimum bill of 3 sq ft: a 10 x 10 pane (0.694) is raised to 3.0. An area of 0.01 or
        ' less, such as one from a zero dimension, is left as it is.
        If sMSQ < 3.0 And sMSQ > 0.01 Then
            sMSQ = 3.0
        End If
        ' This rounded area multiplies every non-flat line and selects the 8.0 size band.
        sMSQ = TormeVex.GeneralMath.Round(sMSQ, 0.001F, TormeVex.GeneralMath.RoundDirection.Nearest)

        '(Glass Pricing)
        If bLoose Or bStandAloneSU Then
            sItmType = "LSE"
        ElseIf bTiltSlide Or bEXT Or bTeutonic Or bSDD Or bFoldingDoor Or bLandS Or bML Or bPivotDoor Or b118ThickDBL Then
            sItmType = "ADD2"
            ' Door-type units with no tempering answer are priced as tempered, while an explicit
            ' No stays annealed. This must run before the group ID is built, because sAccess feeds
            ' the base code and sSplitOption feeds later lookups.
            If sAccess = "ANN" And sBackEndTempered = "" Then
                sAccess = "TE"
                sSplitOption = "TE"
            End If
        Else
            sItmType = "ADD"
        End If

        '(Glass Pricing)
        If sNGI = "NOGLS" Then
            sGroupID = sNGI & "-" & sGlazing
        ElseIf sNGI = "TPL" Then
            sGroupID = "DBL-" & sGlazing & "-" & sAccess & "-" & sPGSMod
        Else
            sGroupID = sNGI & "-" & sGlazing & "-" & sAccess & "-" & sPGSMod
        End If

        ' Cascade Option
        If sGroupID = "DBL-RECT-TE-LOE" Then
            If (bHeritage Or bClassic Or bUltra) AndAlso (bAwning Or bCasement Or bFrenchCasement Or bCSAPicture Or BCSTransom Or bCasementBay Or bCasementBow) AndAlso Not bCustomSize Then
                sGroupID = sGroupID & "-CS"
            End If
        End If

        '(Glass Pricing)
        sSizeGroupID = sSDT
        ' Size bands exist only for 8.0 thickness and are skipped for 118ThickDBL units unless
        ' they have no glass. For example, 62 sq ft gives 8.0-60, 75 gives 8.0-70, and 49.9 keeps
        ' plain 8.0.
        If sSDT = "8.0" And (Not b118ThickDBL Or sNGI = "NOGLS") Then
            If sMSQ >= 70 Then
                sSizeGroupID = sSizeGroupID & "-70"
            ElseIf sMSQ >= 60 Then
                sSizeGroupID = sSizeGroupID & "-60"
            ElseIf sMSQ >= 50 Then
                sSizeGroupID = sSizeGroupID & "-50"
            End If
        End If
        ' A single-glazed Low-E answer changes the base code itself, e.g. SGL-RECT-ANN-CLEAR-366.
        ' This is separate from the solar Low-E surcharge below, which reads the glazing answers.
        If sBackEndSingleGlazedLowE = "Solar Control Low-E" Then
            sGroupID = sGroupID & "-366"
        ElseIf sBackEndSingleGlazedLowE = "Solar Advanced Control Low-E" Then
            sGroupID = sGroupID & "-340"
        End If

        ' Laminated base prices ignore the size band and use '-' for Attr1.
        If sNGI.Contains("Lami") Then
            sPrice = oGlassSU.LookupPricingAttr(sGroupID, sPKG, "-", sItmType, iPriceBookID)

            ' This query fetches the same row only for its flddesc, which decides flat versus
            ' per-square-foot pricing. Its keys must match the LookupPricingAttr arguments above,
            ' or the flag would come from a different row.
            sSQL = "SELECT flddesc FROM AttrPricing WHERE GroupID = '" & sPKG & "' AND Pricecode = '" & Replace(sGroupID, "'", "''") & "' AND Attr1 = '-' AND Attr2 = '" & sItmType & "' AND PriceBook = '" & iPriceBookID & "'"
        Else
            sPrice = oGlassSU.LookupPricingAttr(sGroupID, sPKG, sSizeGroupID, sItmType, iPriceBookID)

            sSQL = "SELECT flddesc FROM AttrPricing WHERE GroupID = '" & sPKG & "' AND Pricecode = '" & Replace(sGroupID, "'", "''") & "' AND Attr1 = '" & Replace(sSizeGroupID, "'", "''") & "' AND Attr2 = '" & sItmType & "' AND PriceBook = '" & iPriceBookID & "'"
        End If

        ' The loop below reads oData's rows right after this call, so it relies on
        ' FillAttributeDataset leaving oData set.
        FillAttributeDataset(sSQL, oData)

        bFlatAdd = False
        ' Any row marked FLAT ADD makes the price a fixed amount, and no matching row leaves it
        ' per square foot.
        For Each oDRow As DataRow In oData.Rows
            If oDRow IsNot Nothing Then
                If oDRow("flddesc") = "FLAT ADD" Then
                    bFlatAdd = True
                End If
            End If
        Next

        If Not bFlatAdd Then
            ' Per-square-foot lines are rounded up to the next 0.05. For example, 8.826 sq ft at
            ' 4.10 gives 36.1866, billed as 36.20, while flat lines are added unrounded.
            sSubTotal += SharedLibrary.MathHelpers.Round(sMSQ * sPrice, 0.05, TormeVex.GeneralMath.RoundDirection.Up)
        Else
            sSubTotal += sPrice
        End If

        'LOW IRON
        bLowIron = False
        ' No low iron for triple, no-glass, laminated, ThermaPlus or 118ThickDBL units, for
        ' obscure pattern with LoE glazing, or for GIA grilles with a Profile bar.
        If Not (sNGI = "TPL") And Not (sNGI = "NOGLS") And Not (sBackEndGlassAtt = "Pattern (Obscure)" And sBackEndGlazing.Contains("LoE")) And Not sNGI.Contains("Lami") And Not bThermaPlus And Not b118ThickDBL Then
            If Not (sGrilleType = "GIA" And sBarSize.Contains("Profile")) Then
                ' Size window: at least 50 sq ft, or both sides 76 inches or more, with neither
                ' side over 126. So 80 x 70 (38.889 sq ft) fails, 80 x 90 passes, and 130 x 60
                ' fails the upper limit.
                If (sMSQ >= 50 Or (sWidth >= 76 And sHeight >= 76)) And (sWidth <= 126 And sHeight <= 126) Then
                    bLowIron = True
                End If
            End If
        End If

        'but if engineered glass is yes then set to true
        If sBackEndEngineeredGlass = "Yes" And Not (bLoose Or bStandAloneSU) Then
            bLowIron = True
        End If

        If bLowIron Then
            ' Low iron always uses the fixed 8MM code with '-' for Attr1, whatever the thickness.
            sPrice = oGlassSU.LookupPricingAttr("8MM", sPKG, "-", sItmType, iPriceBookID)

            sSQL = "SELECT flddesc FROM AttrPricing WHERE GroupID = '" & sPKG & "' AND Pricecode = '8MM' AND Attr1 = '-' AND Attr2 = '" & sItmType & "' AND PriceBook = '" & iPriceBookID & "'"
            FillAttributeDataset(sSQL, oData)

            bFlatAdd = False
            For Each oDRow As DataRow In oData.Rows
                If oDRow IsNot Nothing Then
                    If oDRow("flddesc") = "FLAT ADD" Then
                        bFlatAdd = True
                    End If
                End If
            Next

            If Not bFlatAdd Then
                sSubTotal += SharedLibrary.MathHelpers.Round(sMSQ * sPrice, 0.05, TormeVex.GeneralMath.RoundDirection.Up)
            Else
                sSubTotal += sPrice
            End If

        End If

        '(Glass Pricing)
        'Triple glazed
        If sNGI = "TPL" Then
            ' Unlike the base code, this keeps the TPL prefix, appends -LOE for any of the five
            ' solar glazings, and keys Attr1 on sSDT rather than the size band.
            sGroupID = sNGI & "-" & sGlazing & "-" & sAccess & "-" & sPGSMod
            If sBackEndGlazing = "Solar Low-E" Or sBackEndGlazing = "Solar Control Low-E" Or sBackEndGlazing = "Solar Increased Control Low-E" Or sBackEndGlazing = "Solar Gain Low-E" Or sBackEndGlazing = "Solar Advanced Control Low-E" Then
                sGroupID = sGroupID & "-LOE"
            End If

            sPrice = oGlassSU.LookupPricingAttr(sGroupID, sPKG, sSDT, sItmType, iPriceBookID)

            sSQL = "SELECT flddesc FROM AttrPricing WHERE GroupID = '" & sPKG & "' AND Pricecode = '" & Replace(sGroupID, "'", "''") & "' AND Attr1 = '" & Replace(sSDT, "'", "''") & "' AND Attr2 = '" & sItmType & "' AND PriceBook = '" & iPriceBookID & "'"
            FillAttributeDataset(sSQL, oData)

            bFlatAdd = False
            For Each oDRow As DataRow In oData.Rows
                If oDRow IsNot Nothing Then
                    If oDRow("flddesc") = "FLAT ADD" Then
                        bFlatAdd = True
                    End If
                End If
            Next

            If Not bFlatAdd Then
                sSubTotal += SharedLibrary.MathHelpers.Round(sMSQ * sPrice, 0.05, TormeVex.GeneralMath.RoundDirection.Up)
            Else
                sSubTotal += sPrice
            End If

        End If

        '(Glass Pricing)
        'Solar Control Low-E
        If sBackEndGlazing.Contains("Solar Control Low-E") Or sBackEndOtherGlass.Contains("366") Then
            sGroupID = "366"
            bHAGLS = True
        ElseIf sBackEndGlazing.Contains("Solar Advanced Control Low-E") Or sBackEndOtherGlass.Contains("340") Then
            sGroupID = "340"
            bHAGLS = True
        ElseIf sBackEndOtherGlass.Contains("240") Or sBackEndOtherGlass.Contains("272") Then
            sGroupID = "240"
            bHAGLS = True
        ElseIf sBackEndGlazing.Contains("Solar Gain Low-E") Or (sNGI = "DBL" And sBackEndOtherGlass.Contains("180")) Then
            sGroupID = "180"
            bHAGLS = True
        ElseIf sBackEndGlazing.Contains("Solar Increased Control Low-E") Then
            sGroupID = "452"
            bHAGLS = True
        End If

        If bHAGLS Then

            sPrice = oGlassSU.LookupPricingAttr(sGroupID, sPKG, sSDT, sItmType, iPriceBookID)

            sSQL = "SELECT flddesc FROM AttrPricing WHERE GroupID = '" & sPKG & "' AND Pricecode = '" & Replace(sGroupID, "'", "''") & "' AND Attr1 = '" & Replace(sSDT, "'", "''") & "' AND Attr2 = '" & sItmType & "' AND PriceBook = '" & iPriceBookID & "'"
            FillAttributeDataset(sSQL, oData)

            bFlatAdd = False
            For Each oDRow As DataRow In oData.Rows
                If oDRow IsNot Nothing Then
                    If oDRow("flddesc") = "FLAT ADD" Then
                        bFlatAdd = True
                    End If
                End If
            Next

            If Not bFlatAdd Then
                sSubTotal += SharedLibrary.MathHelpers.Round(sMSQ * sPrice, 0.05, TormeVex.GeneralMath.RoundDirection.Up)
            Else
                sSubTotal += sPrice
            End If

        End If

        '(Glass Pricing)
        If bThermaPlus Then
            bRdcTherma = CSSharedFunctions.CC_IsReducedPriceThermaPlusAuthorized(oGlass)

            ' The price code is the prefix plus the split option, e.g. REDUCEDTHERMAPLUS-TE for an
            ' authorised unit with inside-pane tempering.
            sThermaGroupID = "THERMAPLUS-"
            If CSSharedFunctions.CC_IsReducedPriceThermaPlusAuthorized(oGlass) Then
                sThermaGroupID = "REDUCEDTHERMAPLUS-"
            End If

            sPrice = oGlassSU.LookupPricingAttr(sThermaGroupID & sSplitOption, sPKG, sSDT, sItmType, iPriceBookID)

            sSQL = "SELECT flddesc FROM AttrPricing WHERE GroupID = '" & sPKG & "' AND Pricecode = '" & sThermaGroupID & sSplitOption & "' AND Attr1 = '" & Replace(sSDT, "'", "''") & "' AND Attr2 = '" & sItmType & "' AND PriceBook = '" & iPriceBookID & "'"
            FillAttributeDataset(sSQL, oData)

            bFlatAdd = False
            For Each oDRow As DataRow In oData.Rows
                If oDRow IsNot Nothing Then
                    If oDRow("flddesc") = "FLAT ADD" Then
                        bFlatAdd = True
                    End If
                End If
            Next

            If Not bFlatAdd Then
                sSubTotal += SharedLibrary.MathHelpers.Round(sMSQ * sPrice, 0.05, TormeVex.GeneralMath.RoundDirection.Up)
            Else
                sSubTotal += sPrice
            End If

        End If

        '(Glass Pricing)
        'GRAY, GREEN, BRONZE
        If (sBackEndGlassType = "Bronze" Or sBackEndGlassType = "Grey" Or sBackEndGlassType = "Green" Or sBackEndGlassPattern = "Pattern 62") And Not (sNGI = "SGL") Then
            sGroupID = "NONSGL"

            If sBackEndGlassPattern = "Pattern 62" Then
                sGroupID = sGroupID & "-P62"
            Else
                sGroupID = sGroupID & "-TINT"
            End If

            sPrice = oGlassSU.LookupPricingAttr(sGroupID, sPKG, sSDT, sItmType, iPriceBookID)

            sSQL = "SELECT flddesc FROM AttrPricing WHERE GroupID = '" & sPKG & "' AND Pricecode = '" & Replace(sGroupID, "'", "''") & "' AND Attr1 = '" & Replace(sSDT, "'", "''") & "' AND Attr2 = '" & sItmType & "' AND PriceBook = '" & iPriceBookID & "'"
            FillAttributeDataset(sSQL, oData)

            bFlatAdd = False
            For Each oDRow As DataRow In oData.Rows
                If oDRow IsNot Nothing Then
                    If oDRow("flddesc") = "FLAT ADD" Then
                        bFlatAdd = True
                    End If
                End If
            Next

            If Not bFlatAdd Then
                sSubTotal += SharedLibrary.MathHelpers.Round(sMSQ * sPrice, 0.05, TormeVex.GeneralMath.RoundDirection.Up)
            Else
                sSubTotal += sPrice
            End If

        End If

        '(Glass Pricing)
        'FROSTED, 1/8" GLUE CHIP, AQUALITE, 5/32" VERTICAL REEDED, 5/32" HORIZONTAL REEDED (7/16), 5/32" RAIN
        Select Case sBackEndGlassPattern
            ' The code is built from the pattern answer verbatim, e.g. NONSGL-Frosted Matte, and
            ' Attr1 is the split option (ANN or TE) rather than thickness.
            Case "Frosted Matte", "1/8"" Single Glue Chip", "Aqualite", "5/32"" Vertical Reeded (7/16"")", "5/32"" Horizontal Reeded (7/16"")", "5/32"" Rain"
                If sNGI <> "SGL" Then
                    sGroupID = "NONSGL-" & sBackEndGlassPattern
                Else
                    sGroupID = "SGL-" & sBackEndGlassPattern
                End If
                sPrice = oGlassSU.LookupPricingAttr(sGroupID, sPKG, sSplitOption, sItmType, iPriceBookID)

                sSQL = "SELECT flddesc FROM AttrPricing WHERE GroupID = '" & sPKG & "' AND Pricecode = '" & Replace(sGroupID, "'", "''") & "' AND Attr1 = '" & sSplitOption & "' AND Attr2 = '" & sItmType & "' AND PriceBook = '" & iPriceBookID & "'"
                FillAttributeDataset(sSQL, oData)

                bFlatAdd = False
                For Each oDRow As DataRow In oData.Rows
                    If oDRow IsNot Nothing Then
                        If oDRow("flddesc") = "FLAT ADD" Then
                            bFlatAdd = True
                        End If
                    End If
                Next

                If Not bFlatAdd Then
                    sSubTotal += SharedLibrary.MathHelpers.Round(sMSQ * sPrice, 0.05, TormeVex.GeneralMath.RoundDirection.Up)
                Else
                    sSubTotal += sPrice
                End If

        End Select

        '(Glass Pricing)
        'SOLAR COOL GRAY, SOLAR COOL BRONZE, GRAYLITE
        Select Case sBackEndGlassType
            ' Same scheme for these quarter-inch glass types, keyed by the glass type answer.
            Case "1/4"" Solar Cool Bronze", "1/4"" Solar Cool Grey", "1/4"" Graylite 14"
                If sNGI <> "SGL" Then
                    sGroupID = "NONSGL-" & sBackEndGlassType
                Else
                    sGroupID = "SGL-" & sBackEndGlassType
                End If
                sPrice = oGlassSU.LookupPricingAttr(sGroupID, sPKG, sSplitOption, sItmType, iPriceBookID)

                sSQL = "SELECT flddesc FROM AttrPricing WHERE GroupID = '" & sPKG & "' AND Pricecode = '" & Replace(sGroupID, "'", "''") & "' AND Attr1 = '" & sSplitOption & "' AND Attr2 = '" & sItmType & "' AND PriceBook = '" & iPriceBookID & "'"
                FillAttributeDataset(sSQL, oData)

                bFlatAdd = False
                For Each oDRow As DataRow In oData.Rows
                    If oDRow IsNot Nothing Then
                        If oDRow("flddesc") = "FLAT ADD" Then
                            bFlatAdd = True
                        End If
                    End If
                Next

                If Not bFlatAdd Then
                    sSubTotal += SharedLibrary.MathHelpers.Round(sMSQ * sPrice, 0.05, TormeVex.GeneralMath.RoundDirection.Up)
                Else
                    sSubTotal += sPrice
                End If

        End Select

        '(Glass Pricing)
        'SPANDREL
        If sBackEndGlassAtt = "Spandrel (Opaque)" Then
            ' Spandrel codes include the shape class, e.g. NONSGL-GEO-SPANDREL, with the split
            ' option again in Attr1.
            If sNGI <> "SGL" Then
                sGroupID = "NONSGL-" & sGlazing & "-SPANDREL"
            Else
                sGroupID = "SGL-" & sGlazing & "-SPANDREL"
            End If

            sPrice = oGlassSU.LookupPricingAttr(sGroupID, sPKG, sSplitOption, sItmType, iPriceBookID)

            sSQL = "SELECT flddesc FROM AttrPricing WHERE GroupID = '" & sPKG & "' AND Pricecode = '" & Replace(sGroupID, "'", "''") & "' AND Attr1 = '" & sSplitOption & "' AND Attr2 = '" & sItmType & "' AND PriceBook = '" & iPriceBookID & "'"
            FillAttributeDataset(sSQL, oData)

            bFlatAdd = False
            For Each oDRow As DataRow In oData.Rows
                If oDRow IsNot Nothing Then
                    If oDRow("flddesc") = "FLAT ADD" Then
                        bFlatAdd = True
                    End If
                End If
            Next

            If Not bFlatAdd Then
                sSubTotal += SharedLibrary.MathHelpers.Round(sMSQ * sPrice, 0.05, TormeVex.GeneralMath.RoundDirection.Up)
            Else
                sSubTotal += sPrice
            End If

        End If

        '(Glass Pricing)
        ' NEAT+ COATING
        If sBackEndNeatCoating.Contains("with Neat+ Coating") Then
            sPrice = oGlassSU.LookupPricingAttr("NEAT", sPKG, "-", "-", iPriceBookID)

            sSQL = "SELECT flddesc FROM AttrPricing WHERE GroupID = '" & sPKG & "' AND Pricecode = 'NEAT' AND Attr1 = '-' AND Attr2 = '-' AND PriceBook = '" & iPriceBookID & "'"
            FillAttributeDataset(sSQL, oData)

            bFlatAdd = False
            For Each oDRow As DataRow In oData.Rows
                If oDRow IsNot Nothing Then
                    If oDRow("flddesc") = "FLAT ADD" Then
                        bFlatAdd = True
                    End If
                End If
            Next

            If Not bFlatAdd Then
                sSubTotal += SharedLibrary.MathHelpers.Round(sMSQ * sPrice, 0.05, TormeVex.GeneralMath.RoundDirection.Up)
            Else
                sSubTotal += sPrice
            End If

        End If

        '(Glass Pricing)
        ' GlassPreserve
        If sBackEndNeatCoating.Contains("Glass Preserve") Then
            ' Glass Preserve is priced per shape class, e.g. PRESERVE-RAD.
            sPrice = oGlassSU.LookupPricingAttr("PRESERVE-" & sGlazing, sPKG, "-", "-", iPriceBookID)

            sSQL = "SELECT flddesc FROM AttrPricing WHERE GroupID = '" & sPKG & "' AND Pricecode = 'PRESERVE-" & sGlazing & "' AND Attr1 = '-' AND Attr2 = '-' AND PriceBook = '" & iPriceBookID & "'"
            FillAttributeDataset(sSQL, oData)

            bFlatAdd = False
            For Each oDRow As DataRow In oData.Rows
                If oDRow IsNot Nothing Then
                    If oDRow("flddesc") = "FLAT ADD" Then
                        bFlatAdd = True
                    End If
                End If
            Next

            If Not bFlatAdd Then
                sSubTotal += SharedLibrary.MathHelpers.Round(sMSQ * sPrice, 0.05, TormeVex.GeneralMath.RoundDirection.Up)
            Else
                sSubTotal += sPrice
            End If

        End If

        '(Glass Pricing)
        '5/8" BLACK SPACER, 5/8" CHAMPAGNE SPACER
        If sBackEndGlassSpacer = "Black" Or sBackEndGlassSpacer = "Champagne" Then
            ' Only Black and Champagne spacers cost extra, and the price code is the answer plus '
            ' Spacer'.
            sPrice = oGlassSU.LookupPricingAttr(sBackEndGlassSpacer & " Spacer", sPKG, "-", "-", iPriceBookID)

            sSQL = "SELECT flddesc FROM AttrPricing WHERE GroupID = '" & sPKG & "' AND Pricecode = '" & sBackEndGlassSpacer & " Spacer' AND Attr1 = '-' AND Attr2 = '-' AND PriceBook = '" & iPriceBookID & "'"
            FillAttributeDataset(sSQL, oData)

            bFlatAdd = False
            For Each oDRow As DataRow In oData.Rows
                If oDRow IsNot Nothing Then
                    If oDRow("flddesc") = "FLAT ADD" Then
                        bFlatAdd = True
                    End If
                End If
            Next

            If Not bFlatAdd Then
                sSubTotal += SharedLibrary.MathHelpers.Round(sMSQ * sPrice, 0.05, TormeVex.GeneralMath.RoundDirection.Up)
            Else
                sSubTotal += sPrice
            End If

        End If

        ' High Altitude glass will have an extra charge added per glass
        If sBackEndHighAltitude = "Yes" Then
            ' Attr1 is TPL only for triple glazing. Every other glass code, SGL and laminated
            ' included, uses the DBL rate.
            Dim sThickness As String = "DBL"
            If sNGI = "TPL" Then
                sThickness = "TPL"
            End If
            sPrice = oGlassSU.LookupPricingAttr("HA", sPKG, sThickness, "-", iPriceBookID)

            sSQL = "SELECT flddesc FROM AttrPricing WHERE GroupID = '" & sPKG & "' AND Pricecode = 'HA' AND Attr1 = '" & sThickness & "' AND Attr2 = '-' AND PriceBook = '" & iPriceBookID & "'"
            FillAttributeDataset(sSQL, oData)

            bFlatAdd = False
            For Each oDRow As DataRow In oData.Rows
                If oDRow IsNot Nothing Then
                    If oDRow("flddesc") = "FLAT ADD" Then
                        bFlatAdd = True
                    End If
                End If
            Next

            If Not bFlatAdd Then
                sSubTotal += SharedLibrary.MathHelpers.Round(sMSQ * sPrice, 0.05, TormeVex.GeneralMath.RoundDirection.Up)
            Else
                sSubTotal += sPrice
            End If

        End If

        ' CRATE CHARGE FOR RECT 82x82 + & OTHER GEO SHAPES 80x80+
        If ((sGlazing = "RECT" And sWidth > 82 And sHeight > 82) Or (Not (sGlazing = "RECT") And sWidth > 80 And sHeight > 80)) And Not (sNGI = "NOGLS") Then
            sPrice = oGlassSU.LookupPricingAttr("Crate", sPKG, "-", "-", iPriceBookID)

            sSQL = "SELECT flddesc FROM AttrPricing WHERE GroupID = '" & sPKG & "' AND Pricecode = 'Crate' AND Attr1 = '-' AND Attr2 = '-' AND PriceBook = '" & iPriceBookID & "'"
            FillAttributeDataset(sSQL, oData)

            bFlatAdd = False
            For Each oDRow As DataRow In oData.Rows
                If oDRow IsNot Nothing Then
                    If oDRow("flddesc") = "FLAT ADD" Then
                        bFlatAdd = True
                    End If
                End If
            Next

            If Not bFlatAdd Then
                sSubTotal += SharedLibrary.MathHelpers.Round(sMSQ * sPrice, 0.05, TormeVex.GeneralMath.RoundDirection.Up)
            Else
                sSubTotal += sPrice
            End If

        End If

        ' The total is not rounded again, because each non-flat line was already rounded up to
        ' 0.05 on its own.
        Return sSubTotal

    End Function

End Class
