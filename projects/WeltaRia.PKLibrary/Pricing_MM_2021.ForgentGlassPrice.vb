' Computes one Forgent glass charge for a glass subunit, picked by the strReturn text: glass,
' base, spacer, preserve or impact price. ForgentGlassPrice climbs to the top unit, reads unit
' answers there and glass answers on the subunit, and turns the rough opening into a square-foot
' factor that most charges multiply. Glass, base, spacer and preserve charges are built only for
' the Forgent Series or certain Teutonic Series sliding doors, while the engineered add-on and the
' impact total run for any series. Each charge sums LookupPricingAttr rows keyed by answer text, a
' code string, a tempered or shape column and the price book id.
Imports WeltaRia.PKLibrary.CSSharedFunctions
Imports TormeVex
Imports WeltaRia.PKLibrary.SharedLibrary
Partial Public Class Pricing_MM_2021
    Inherits VSAPKLibrary

#Region "Glass"
    'This method can be called to return specific glass pricing from either the Glass for Forgent Series or Forgent Specialty under Optional Options > Other > Glass
    Private Function ForgentGlassPrice(ByVal oCommon As VSACommon, ByVal oGlassSU As Window, ByVal strReturn As String) As Single
        ' Every accumulator starts at 0 and only the one tied to the requested strReturn is
        ' filled, so a call for one charge leaves the others at 0. dPrice is the exception: the
        ' glass and base price paths share it, and in the impact path it holds only the extra
        ' laminate and tint charges.
        Dim oDim As Dimension
        Dim iPriceBookID As Integer
        Dim oTopUnit As Window = oGlassSU
        Dim sSeriesName As String = ""
        Dim sBackEndValue As String = ""
        Dim sBackEndValue_Model As String = ""
        Dim sBackEndThickness As String = ""
        Dim dPrice As Single = 0
        Dim dPriceBack As Single = 0
        Dim dPriceReturn As Single = 0
        Dim dPriceImpact As Single = 0
        Dim dPriceWhiteHue As Single = 0
        Dim dPriceImpactTotal As Single = 0

        ' The loop follows ParentWindow links until a window has no parent. That top unit supplies
        ' the price book id, the series name, the opening-style tests and the unit-wide answers.
        ' If oGlassSU has no parent, it is its own top unit.
        While oTopUnit.ParentWindow IsNot Nothing
            oTopUnit = CType(oTopUnit.ParentWindow, Window)
        End While
        ' The price book id comes from the top unit's library object and is passed to every
        ' lookup. The engineered glass step later swaps it for a fixed value.
        iPriceBookID = GetPriceBookID(oTopUnit.LibraryObject)

        ' The series name is compared at the series gate further down. Any series other than the
        ' ones named there yields 0 for the glass, base, spacer and preserve charges.
        sSeriesName = oTopUnit.SeriesName

        'Declares booleans for opening styles
        Dim oDirectSetGlass As Boolean
        Dim oCasementGlass As Boolean
        Dim oLooseGlass As Boolean
        Dim oUseReducedThermaPlusProgressive As Boolean
        Dim oUseFrostedMattePriceDoubled As Boolean
        Dim oUse14GlassThicknessPricing As Boolean
        Dim oUseDevServer As Boolean
        Dim oIsTripleGlazed As Boolean
        Dim oRectangle As Boolean
        Dim oIsSubUnitIncludedGlass As Boolean
        Dim oIsGeometric As Boolean
        Dim oIsStandardRoundTop As Boolean
        Dim oIsAwning As Boolean
        Dim oIsDoubleHung As Boolean
        Dim oIsForgentSlidingWindow As Boolean
        Dim oIsForgentTripleSlidingWindow As Boolean
        Dim oIsFSCSlidingDoor As Boolean
        Dim oIsFSCSlidingDoorTransom As Boolean
        Dim oIsSlidingDoor As Boolean
        Dim oIsSlidingDoorTransom As Boolean
        Dim oIsExteriorDoor As Boolean
        Dim oIsSwingingDoorTransom As Boolean
        Dim oIsDoor As Boolean

        ' Both tests run before the early return. A subunit that is not subunit-included glass, or
        ' a top unit that is loose glass, prices at 0 for every strReturn before any question is
        ' read.
        oLooseGlass = CC_IsLooseGlass(oTopUnit)
        oIsSubUnitIncludedGlass = CC_IsSubUnitIncludedGlass(oGlassSU)
        If oIsSubUnitIncludedGlass = False Or oLooseGlass = True Then Return 0
        oCasementGlass = CC_IsCasement(oTopUnit)
        oDirectSetGlass = CC_IsDirectSet(oTopUnit)
        oRectangle = CC_IsRectangle(oTopUnit)
        oIsGeometric = CC_IsGeometric(oTopUnit)
        oIsStandardRoundTop = CC_IsStandardRoundTop(oTopUnit)
        oIsAwning = CC_IsAwning(oTopUnit)
        oIsDoubleHung = CC_IsDoubleHung(oTopUnit)
        oIsForgentSlidingWindow = CC_IsForgentSlidingWindow(oTopUnit)
        oIsForgentTripleSlidingWindow = CC_IsForgentTripleSlidingWindow(oTopUnit)
        oIsFSCSlidingDoor = CC_IsFSCSlidingDoor(oTopUnit)
        oIsFSCSlidingDoorTransom = CC_IsFSCSlidingDoorTransom(oTopUnit)
        oIsSlidingDoor = CC_IsSlidingDoor(oTopUnit)
        oIsSlidingDoorTransom = CC_IsSlidingDoorTransom(oTopUnit)
        oIsExteriorDoor = CC_IsExteriorDoor(oTopUnit)
        oIsSwingingDoorTransom = CC_IsSwingingDoorTransom(oTopUnit)
        oUseDevServer = CC_IsUserOnDevServer(oTopUnit)
        ' These flags change pricing below. The 14 inch flag and oIsDoor drive the untempered
        ' override for small panes. The reduced Therma Plus flag adds a descriptor suffix. The
        ' Frosted Matte flag swaps the pattern lookup key.
        oUse14GlassThicknessPricing = CC_Is14TemperedAuthorized(oTopUnit)
        oUseReducedThermaPlusProgressive = CC_IsReducedPriceThermaPlusAuthorized(oTopUnit)
        oIsDoor = CC_IsDoor(oTopUnit)
        oUseFrostedMattePriceDoubled = CC_IsFrostedMattePriceDoubled(oTopUnit)

        'OPTION VARIABLES
        Dim sBackEndImpact As String = GetQuestionCurrentBackEndValue(oTopUnit, "Performance", "Performance")
        sBackEndValue_Model = GetQuestionCurrentBackEndValue(oTopUnit, "Unit", "Model")
        ' The Glass Thickness answer decides the main path. Double Glazed, Offset/STC and Triple
        ' Glazed each select their own base lookup, and any other answer leaves the base charge at
        ' 0, so only the add-ons accumulate.
        sBackEndThickness = GetQuestionCurrentBackEndValue(oTopUnit, "Glass", "Glass Thickness")
        sBackEndValue = GetQuestionCurrentBackEndValue(oTopUnit, "Glass", "Glass")
        ' When the Glass answer is Other, the real glass choice is read from the Other Glass
        ' question, so every later test on sBackEndValue sees that second answer.
        If sBackEndValue = "Other" Then sBackEndValue = GetQuestionCurrentBackEndValue(oTopUnit, "Glass", "Other Glass")
        Dim sBackEndSpacer As String = GetQuestionCurrentBackEndValue(oTopUnit, "Glass", "Glass Spacer")
        Dim sBackEndHighAltitude As String = GetQuestionCurrentBackEndValue(oTopUnit, "Glass", "High Altitude")
        Dim sBackEndGlassPreserve As String = GetQuestionCurrentBackEndValue(oTopUnit, "Glass", "Glass Preserve / Neat+ Coating")
        Dim sBackEndGlassBead As String = GetQuestionCurrentBackEndValue(oTopUnit, "Glass", "Glazing Bead")
        ' From here the answers come from the glass subunit rather than the top unit. Two subunits
        ' of one unit can therefore price differently by glass type, obscure, pattern, tempered,
        ' tint, engineered choice and pane thickness.
        Dim sBackEndGlassType As String = GetQuestionCurrentBackEndValue(oGlassSU, "Glass", "Glass Type")
        Dim sBackEndObscure As String = GetQuestionCurrentBackEndValue(oGlassSU, "Glass", "Obscure / Opaque Glass")
        Dim sBackEndPattern As String = GetQuestionCurrentBackEndValue(oGlassSU, "Glass", "Glass Pattern")
        Dim sBackEndTempered As String = GetQuestionCurrentBackEndValue(oGlassSU, "Glass", "Tempered")
        Dim sBackEndLaminateColor As String = GetQuestionCurrentBackEndValue(oGlassSU, "Glass", "Laminate Color / Glass Tint")
        Dim sBackEndEngineeredGlass As String = GetQuestionCurrentBackEndValue(oGlassSU, "Glass", "Engineered Glass")
        Dim sBackEndExteriorPane As String = GetQuestionCurrentBackEndValue(oGlassSU, "Glass", "Exterior Pane Thickness")
        Dim sBackEndInteriorPane As String = GetQuestionCurrentBackEndValue(oGlassSU, "Glass", "Interior Pane Thickness")
        oIsTripleGlazed = CC_IsTripleGlazed(oTopUnit)

        ' Any glass value containing No Glass ends pricing with 0 before any lookup is made, even
        ' when other words surround it.
        If sBackEndValue.Contains("No Glass") Then Return 0

        'Sash Splits
        oDim = oTopUnit.Dimensions("Sash Split")

        'IMPACT
        Dim PriceZone As String = CustomString("ReturnForgentImpactPriceZone", oCommon, oTopUnit)
        Dim sPaneThickness As String = ""
        Dim sBackEndGlassSpacerDescriptor As String = ""
        Dim sBackEndGlassType_Descriptor As String = ""
        ' This descriptor is seeded with the subunit Glass Type answer. Lookups keyed by
        ' sBackEndValue_Descriptor therefore price the glass type, not the Glass choice held in
        ' sBackEndValue.
        Dim sBackEndValue_Descriptor As String = sBackEndGlassType
        Dim oUseSpecialtyLaminatedGlass As Boolean = False
        Dim oUseFloatGlassLookupPrice As Boolean = False
        Dim oIsLaminatedGlass As Boolean = False
        Dim p_TriggersOversizedVerticalSpandrel As Boolean = False
        Dim p_TriggersOversizedHorizontalSpandrel As Boolean = False

        Dim sGlassDescriptor As String = ""
        Dim sSlidingDoorPrice As String = ""

        ' Rect or Shape becomes the fourth lookup key for most charges. The sliding door copy
        ' starts the same but may gain a suffix, and it is used only where the code passes
        ' sSlidingDoorPrice.
        If oRectangle = True Then
            sGlassDescriptor = "Rect"
            sSlidingDoorPrice = "Rect"
        Else
            sGlassDescriptor = "Shape"
            sSlidingDoorPrice = "Shape"
        End If

        ' For example, an authorised rectangle whose value contains Therma Plus looks up
        ' Rect-ReducedTP in the rectangle double glazed charge. An authorised shape looks up
        ' Shape-ReducedTP in the shape value and Therma Plus charges. sGlassDescriptor keeps the
        ' plain Rect or Shape.
        If oUseReducedThermaPlusProgressive = True And sBackEndValue.Contains("Therma Plus") Then sSlidingDoorPrice = sSlidingDoorPrice + "-ReducedTP"

        If oIsTripleGlazed = False And (sBackEndValue = "H-K LoE 240 Insulated" Or sBackEndValue = "Solar Advanced Control Low-E" Or sBackEndValue = "Solar Advanced Control Low-E with Therma Plus" Or sBackEndValue = "Solar Gain Low-E" Or sBackEndValue = "Solar Low-E with Therma Plus" Or sBackEndValue = "Solar Control Low-E" Or sBackEndValue = "Solar Increased Control Low-E" Or sBackEndValue = "Solar Control Low-E with Therma Plus" Or sBackEndValue = "Solar Increased Control Low-E with Therma Plus" Or sBackEndValue = "H-K LoE 272 Insulated") Then
            oUseFloatGlassLookupPrice = True
        End If

        If (sBackEndValue = "Solar Gain Low-E" And oIsTripleGlazed = True) Or sBackEndValue = "H-K LoE 240 surface #2/LoE 180 surface #5" Or sBackEndValue = "H-K LoE 240 surface #2/Non-H-K LoE surface #5" Or sBackEndValue = "Solar Low-E" And oIsTripleGlazed = True Or sBackEndValue = "Solar Advanced Control Low-E" And oIsTripleGlazed = True Or sBackEndValue = "H-K LoE 340 surface #2/Non-H-K LoE surface #5" Or sBackEndValue = "H-K LoE 270 surface #2/Non-H-K LoE surface #5" Or sBackEndValue = "Solar Control Low-E" And oIsTripleGlazed = True Or sBackEndValue = "H-K LoE 366 surface #2/Non-H-K LoE surface #5" Or sBackEndValue = "Non-H-K LoE surface #2/LoE 180 surface #5" Or sBackEndValue = "H-K LoE 366 surface #2/LoE 180 surface #4/TP #6" Or sBackEndValue = "Solar Increased Control Low-E" And oIsTripleGlazed = True Then
            oUseSpecialtyLaminatedGlass = True
        End If

        ' Glass types starting with Lami mark laminated glass. Such glass skips the glass type
        ' surcharge in the rectangle path and the shape double glazed path, and in the impact path
        ' it enables the oversize interlayer charge.
        If sBackEndGlassType.StartsWith("Lami") Then oIsLaminatedGlass = True

        Dim sGlassTypeValue As String = ""
        ' Each link of the chain is checked for Nothing, so a missing group, question or value
        ' leaves sGlassTypeValue empty. Empty text contains neither PVB nor SGP, so the impact
        ' lookups then use the SGP keys and the White Hue charge stays 0.
        If Not oGlassSU.QuestionGroups("Glass") Is Nothing AndAlso Not oGlassSU.QuestionGroups("Glass").Questions("Glass Type") Is Nothing AndAlso Not oGlassSU.QuestionGroups("Glass").Questions("Glass Type").CurrentStringValue Is Nothing Then
            sGlassTypeValue = oGlassSU.QuestionGroups("Glass").Questions("Glass Type").CurrentStringValue.ToString
        End If

        Dim iPanelsWide As Double
        If Not oTopUnit.ParentWindowset Is Nothing AndAlso Not oTopUnit.ParentWindowset.LayoutQuestions("Number of Panels Wide") Is Nothing Then
            iPanelsWide = oTopUnit.ParentWindowset.LayoutQuestions("Number of Panels Wide").CurrentFloatValue
        End If
        ' The rough opening, not the glass size, drives the area factor. Its width and height also
        ' feed the oversized spandrel test, where a side above 130 adds a charge.
        Dim dRoughOpeningWidth As Double = CSSharedFunctions.CustomValue("GetRoughOpeningWidth", oCommon, oTopUnit)
        Dim dRoughOpeningHeight As Double = CSSharedFunctions.CustomValue("GetRoughOpeningHeight", oCommon, oTopUnit)

        Dim dSpacers As Double = 0.0
        ' Area in square feet is width times height over 144. For a 36 by 48 inch opening that is
        ' 1728 / 144 = 12. After the Round call, this figure, as dSpacers, multiplies almost every
        ' per-area lookup below.
        Dim dSlidingSquareFeet As Double = (dRoughOpeningWidth * dRoughOpeningHeight) / 144.0    'Base this on RO
        dSpacers = Round(dSlidingSquareFeet, 0.01)

        Dim dGlassWidth As Double = 0.0
        Dim dGlassHeight As Double = 0.0
        ' The subunit's own width and height are used only for the 14 inch tempered rule and the
        ' 40 square foot laminated tests. Those tests depend on the glass size, while the charges
        ' themselves scale by the opening area.
        dGlassWidth = Round(oGlassSU.Width, 0.0001)
        dGlassHeight = Round(oGlassSU.Height, 0.0001)
        Dim dGlassBaseCost As Double = CSSharedFunctions.CustomValue("CalculateGlassBaseCost", oCommon, oGlassSU)
        Dim dSlidingDoorExtraDoorGlass As Double = 0.0

        ' The opening area is shared among the glass pieces. Double hung, sliding window and FSC
        ' sliding door glass each pay for half, so the 12 square foot opening above charges 6 per
        ' subunit.
        If oIsDoubleHung = True Or oIsForgentSlidingWindow = True Or oIsFSCSlidingDoor = True Then
            dSpacers = dSpacers / 2
        ElseIf oIsForgentTripleSlidingWindow = True Then
            'trim down dSpacers for the glass type based on how many panels wide it is
            If oDim.CurrentAnswer.BackendName IsNot Nothing AndAlso oDim.CurrentAnswer.BackendName.Contains("1/3 - 1/3 - 1/3") Then
                dSpacers = dSpacers / 3
            ElseIf oGlassSU.SubUnitDisplayName.Contains("Left") Or oGlassSU.SubUnitDisplayName.Contains("Right") Then
                dSpacers = dSpacers / 4
            Else
                dSpacers = dSpacers / 2
            End If
        End If

        ' This gate admits only Forgent Series units, or Teutonic Series units that are FSC
        ' sliding doors, their transoms or sliding doors, to the glass, base, spacer and preserve
        ' charges. The engineered add-on and the impact total below sit outside it and run for any
        ' series.
        If (sSeriesName = "Forgent Series") Or ((oIsFSCSlidingDoor = True Or oIsFSCSlidingDoorTransom = True Or oIsSlidingDoor = True) And sSeriesName = "Teutonic Series") Then
            ' Glass Price and Base Price follow the same steps here and return the same dPrice.
            ' They differ only because the engineered laminated add-on later is applied for Glass
            ' Price alone.
            If strReturn = "Forgent Glass Price" Or strReturn = "Forgent Glass Base Price" Then

                ' The rectangle path passes the tempered answer as the third lookup key, so
                ' tempered and untempered rectangles read different rows. The shape path below
                ' mostly passes a dash and adds tempering as its own lookup.
                If oRectangle = True Then
                    If (oIsFSCSlidingDoor = True Or oIsFSCSlidingDoorTransom = True) And sSeriesName = "Teutonic Series" Then
                        ' Because sBackEndTempered is overwritten, the engineered glass test later
                        ' in the same call also sees No for these doors.
                        sBackEndTempered = "No" 'Both door parts are the same size so only pay for one of the same size parts.
                    End If

                    ' For example, with the authorisation set, a tempered 12 by 30 inch window
                    ' pane has a side of 14 or less and is priced as untempered, while a door
                    ' keeps its tempered price. The overwrite also lets the engineered glass test
                    ' below pass.
                    If oUse14GlassThicknessPricing = True And sBackEndTempered = "Yes" And (dGlassWidth <= 14 Or dGlassHeight <= 14) And oIsDoor = False Then
                        sBackEndTempered = "No"
                    End If
                    ' Double Glazed and Offset/STC read the base rate from the sliding door
                    ' descriptor under code 1677, and Offset/STC also collects the bead charge
                    ' after rounding. Triple Glazed reads code 1678 with the plain descriptor.
                    ' Both assign rather than add, so they start the total.
                    If sBackEndThickness = "Double Glazed" Or sBackEndThickness = "Offset/STC" Then
                        'Added Modular Double Glazed Default Offset - All Offset Options pay STC Offset pricing as well as the patched Lookup - 2022.01.03
                        dPrice = dSpacers * oGlassSU.LookupPricingAttr(sBackEndValue, "1677", sBackEndTempered, sSlidingDoorPrice, iPriceBookID)
                    End If
                    If sBackEndThickness = "Triple Glazed" Then
                        dPrice = dSpacers * (oGlassSU.LookupPricingAttr(sBackEndValue, "1678", sBackEndTempered, sGlassDescriptor, iPriceBookID))  'changed from SlidingDoorPrice to GlassDescriptor 06/03/2020 
                    End If
                    ' High Altitude is a flat charge, not multiplied by the area, and it is added
                    ' in every thickness path.
                    If sBackEndHighAltitude = "Yes" Then
                        dPrice += oGlassSU.LookupPricingAttr("High Altitude", "1679", "-", sGlassDescriptor, iPriceBookID)  'changed from SlidingDoorPrice to GlassDescriptor 06/03/2020 
                    End If

                    ' The glass type surcharge is skipped for Custom, Clear and any Lami type. A
                    ' 1/4 inch Laminated type does not start with Lami, so it is charged. When its
                    ' glass exceeds 40 square feet it is charged a second time; 60 by 100 inch
                    ' glass is 6000 / 144, about 41.7.
                    If sBackEndGlassType <> "Custom" And sBackEndGlassType <> "Clear" And oIsLaminatedGlass = False Then
                        dPrice = dPrice + (dSpacers * oGlassSU.LookupPricingAttr(sBackEndValue_Descriptor, "1679", sBackEndTempered, sGlassDescriptor, iPriceBookID))   'changed from SlidingDoorPrice to GlassDescriptor 06/03/2020 
                        If sBackEndGlassType = "1/4"" Laminated" And (dGlassWidth * dGlassHeight) / 144 > 40 Then
                            Dim dAddlLaminateCost As Double = dSpacers * oGlassSU.LookupPricingAttr(sBackEndValue_Descriptor, "1679", sBackEndTempered, sGlassDescriptor, iPriceBookID)   'changed from SlidingDoorPrice to GlassDescriptor 06/03/2020 
                            dPrice += dAddlLaminateCost
                        End If

                        ' Tint charges sit inside the glass type test, so Clear, Custom or Lami
                        ' glass pays no tint here. The tint answer is shortened to its colour name
                        ' before the lookup.
                        If sBackEndLaminateColor = "Bronze Tint" Or sBackEndLaminateColor = "Grey Tint" Or sBackEndLaminateColor = "Green Tint" Or sBackEndLaminateColor = "White Hue Obscure Laminate" Then
                            Dim sTintColorBackEndDescriptor As String = ""
                            If sBackEndLaminateColor = "Bronze Tint" Then
                                sTintColorBackEndDescriptor = "Bronze"
                            ElseIf sBackEndLaminateColor = "Grey Tint" Then
                                sTintColorBackEndDescriptor = "Grey"
                            ElseIf sBackEndLaminateColor = "Green Tint" Then
                                sTintColorBackEndDescriptor = "Green"
                            ElseIf sBackEndLaminateColor = "White Hue Obscure Laminate" Then
                                sTintColorBackEndDescriptor = "White Hue"
                            End If
                            dPrice += dSpacers * oGlassSU.LookupPricingAttr(sTintColorBackEndDescriptor, "1679", sBackEndTempered, sGlassDescriptor, iPriceBookID)    'changed from SlidingDoorPrice to GlassDescriptor 06/03/2020 
                        End If
                    End If
                    ' An obscure answer of None adds nothing. Spandrel pays its own per-area rate
                    ' plus one more full charge for each oversize trigger. Other obscure answers
                    ' price the chosen pattern unless it is Custom.
                    If sBackEndObscure <> "None" Then
                        If sBackEndObscure = "Spandrel (Opaque)" Then
                            dPrice += dSpacers * oGlassSU.LookupPricingAttr(sBackEndObscure, "1679", sBackEndTempered, sGlassDescriptor, iPriceBookID)   'changed from SlidingDoorPrice to GlassDescriptor 06/03/2020 
                            ' For example, a 140 by 60 inch opening is 8400 / 144, about 58.3
                            ' square feet. With no division of the area both triggers fire, and
                            ' spandrel is charged three times, with descriptors Rect, 130 and 50.
                            If dRoughOpeningWidth > 130 Or dRoughOpeningHeight > 130 Then p_TriggersOversizedHorizontalSpandrel = True
                            If dSpacers > 50 Then p_TriggersOversizedVerticalSpandrel = True
                            If p_TriggersOversizedHorizontalSpandrel = True Then dPrice += dSpacers * oGlassSU.LookupPricingAttr(sBackEndObscure, "1679", sBackEndTempered, "130", iPriceBookID)
                            If p_TriggersOversizedVerticalSpandrel = True Then dPrice += dSpacers * oGlassSU.LookupPricingAttr(sBackEndObscure, "1679", sBackEndTempered, "50", iPriceBookID)
                        Else
                            If sBackEndPattern <> "Custom" Then
                                ' With the doubled Frosted Matte flag, the 1/4 inch Frosted Matte
                                ' row is read in place of the plain Frosted Matte row.
                                If oUseFrostedMattePriceDoubled = True And sBackEndPattern = "Frosted Matte" Then
                                    dPrice += dSpacers * oGlassSU.LookupPricingAttr("1/4"" Frosted Matte", "1679", sBackEndTempered, sGlassDescriptor, iPriceBookID)   'changed from SlidingDoorPrice to GlassDescriptor 06/03/2020 
                                Else
                                    dPrice += dSpacers * oGlassSU.LookupPricingAttr(sBackEndPattern, "1679", sBackEndTempered, sGlassDescriptor, iPriceBookID)
                                End If
                            End If
                        End If
                    End If
                    ' The rectangle total is rounded here, before the Offset/STC bead and
                    ' engineered add-ons, which are added afterwards.
                    dPrice = Round(dPrice, 0.05, 2)

                Else

                    ' Shapes build the double glazed price from parts: a BASE GLASS rate, the
                    ' glass value rate, a Therma Plus rate when the value contains it, and a rate
                    ' keyed by the tempered answer. All four use code 1677 with a dash as the
                    ' tempered column.
                    If sBackEndThickness = "Double Glazed" Then
                        dPrice = dSpacers * oGlassSU.LookupPricingAttr("BASE GLASS", "1677", "-", sGlassDescriptor, iPriceBookID)   'changed from SlidingDoorPrice to GlassDescriptor 06/03/2020 
                        ' Solar Low-E and Solar Low-E with Therma Plus skip the value rate. The
                        ' second still pays the Therma Plus rate just below.
                        If Not sBackEndValue = "Solar Low-E" And Not sBackEndValue = "Solar Low-E with Therma Plus" Then
                            dPrice += dSpacers * oGlassSU.LookupPricingAttr(sBackEndValue, "1677", "-", sSlidingDoorPrice, iPriceBookID)
                        End If
                        If sBackEndValue.Contains("Therma Plus") Then
                            dPrice += dSpacers * oGlassSU.LookupPricingAttr("Therma Plus", "1677", "-", sSlidingDoorPrice, iPriceBookID)
                        End If
                        ' The tempered answer itself is the lookup key, so any answer other than
                        ' No, such as Yes, adds the row named by that answer.
                        If sBackEndTempered <> "No" Then
                            dPrice += dSpacers * oGlassSU.LookupPricingAttr(sBackEndTempered, "1677", "-", sGlassDescriptor, iPriceBookID)  'changed from SlidingDoorPrice to GlassDescriptor 06/03/2020 
                        End If

                        If sBackEndHighAltitude = "Yes" Then
                            dPrice += oGlassSU.LookupPricingAttr("High Altitude", "1679", "-", sGlassDescriptor, iPriceBookID)  'changed from.. 06/03/2020 

                        End If

                        ' Unlike the rectangle path, only Clear and Lami types are excluded here,
                        ' not Custom. The 40 square foot repeat and the tint charge follow the
                        ' rectangle rules but with a dash in the tempered column.
                        If sBackEndGlassType <> "Clear" And oIsLaminatedGlass = False Then
                            dPrice += dSpacers * oGlassSU.LookupPricingAttr(sBackEndValue_Descriptor, "1679", "-", sGlassDescriptor, iPriceBookID)   'changed from SlidingDoorPrice to GlassDescriptor 06/03/2020 
                            If sBackEndGlassType = "1/4"" Laminated" And (dGlassWidth * dGlassHeight) / 144 > 40 Then
                                Dim dAddlLaminateCost As Double = dSpacers * oGlassSU.LookupPricingAttr(sBackEndValue_Descriptor, "1679", "-", sGlassDescriptor, iPriceBookID) 'changed to GlassDCSR 061720
                                dPrice += dAddlLaminateCost
                            End If
                            If sBackEndLaminateColor = "Bronze Tint" Or sBackEndLaminateColor = "Grey Tint" Or sBackEndLaminateColor = "Green Tint" Or sBackEndLaminateColor = "White Hue Obscure Laminate" Then
                                Dim sTintColorBackEndDescriptor As String = ""
                                If sBackEndLaminateColor = "Bronze Tint" Then
                                    sTintColorBackEndDescriptor = "Bronze"
                                ElseIf sBackEndLaminateColor = "Grey Tint" Then
                                    sTintColorBackEndDescriptor = "Grey"
                                ElseIf sBackEndLaminateColor = "Green Tint" Then
                                    sTintColorBackEndDescriptor = "Green"
                                ElseIf sBackEndLaminateColor = "White Hue Obscure Laminate" Then
                                    sTintColorBackEndDescriptor = "White Hue"
                                End If
                                dPrice += dSpacers * oGlassSU.LookupPricingAttr(sTintColorBackEndDescriptor, "1679", "-", sGlassDescriptor, iPriceBookID)
                            End If
                        End If

                        If sBackEndObscure <> "None" Then
                            If sBackEndObscure = "Spandrel (Opaque)" Then
                                ' Spandrel on a shape refines the descriptor by shape family.
                                ' Trapezoids and triangles use Trap; hexagons, octagons and
                                ' concave pentagons use Pent; the listed round, radius, cottage
                                ' and gable shapes use Radius; circles use Circle; unlisted shapes
                                ' keep Shape. This spandrel lookup passes the tempered answer,
                                ' unlike the other shape lookups.
                                If oRectangle = True Then
                                    sGlassDescriptor = "Rect"
                                ElseIf oGlassSU.Shape = WindowTypes.Trapezoid_With_Open_Top Or oGlassSU.Shape = WindowTypes.Trapezoid Or oGlassSU.Shape = WindowTypes.Triangle Then
                                    sGlassDescriptor = "Trap"
                                ElseIf oGlassSU.Shape = WindowTypes.Hexagon Or oGlassSU.Shape = WindowTypes.Octagon Or oGlassSU.Shape = WindowTypes.Concave_Pentagon Then
                                    sGlassDescriptor = "Pent"
                                ElseIf oGlassSU.Shape = WindowTypes.Rectangle_Flat_Top_Radius_Bottom_Corners Or oGlassSU.Shape = WindowTypes.Rectangle_Radius_Bottom_Corners Or oGlassSU.Shape = WindowTypes.Rectangle_With_Half_Radius_Top_Corners Or oGlassSU.Shape = WindowTypes.Rectangle_With_Radius_Top_Corners Or oGlassSU.Shape = WindowTypes.Rectangle_Half_Round Or oGlassSU.Shape = WindowTypes.Rectangle_Full_Round Or oGlassSU.Shape = WindowTypes.Round_Head Or oGlassSU.Shape = WindowTypes.Radius_Corners Or oGlassSU.Shape = WindowTypes.Rectangle_Cottage Or oGlassSU.Shape = WindowTypes.Aluminum_Six_Sided_Gable Or oGlassSU.Shape = WindowTypes.Half_Round Or oGlassSU.Shape = WindowTypes.Full_Round Then
                                    sGlassDescriptor = "Radius"
                                ElseIf oGlassSU.Shape = WindowTypes.Circle Or oGlassSU.Shape = WindowTypes.Five_Sixths_Circle Then
                                    sGlassDescriptor = "Circle"
                                End If

                                'Set Spacers with Non Modular and Modular Options - 2020.12.31
                                If dRoughOpeningWidth > 130 Or dRoughOpeningHeight > 130 Then p_TriggersOversizedHorizontalSpandrel = True
                                If dSpacers > 50 Then p_TriggersOversizedVerticalSpandrel = True
                                dPrice += dSpacers * oGlassSU.LookupPricingAttr(sBackEndObscure, "1679", sBackEndTempered, sGlassDescriptor, iPriceBookID)   'changed from SlidingDoorPrice to GlassDescriptor 06/03/2020 
                                If p_TriggersOversizedHorizontalSpandrel = True Then dPrice += dSpacers * oGlassSU.LookupPricingAttr(sBackEndObscure, "1679", sBackEndTempered, "130", iPriceBookID)
                                If p_TriggersOversizedVerticalSpandrel = True Then dPrice += dSpacers * oGlassSU.LookupPricingAttr(sBackEndObscure, "1679", sBackEndTempered, "50", iPriceBookID)
                            Else
                                If sBackEndPattern <> "Custom" Then
                                    If oUseFrostedMattePriceDoubled = True And sBackEndPattern = "Frosted Matte" Then
                                        ' The Frosted Matte swap works as for rectangles, with a
                                        ' dash in the tempered column.
                                        dPrice += dSpacers * oGlassSU.LookupPricingAttr("1/4"" Frosted Matte", "1679", "-", sGlassDescriptor, iPriceBookID)
                                    Else
                                        dPrice += dSpacers * oGlassSU.LookupPricingAttr(sBackEndPattern, "1679", "-", sGlassDescriptor, iPriceBookID)
                                    End If
                                End If
                            End If
                        End If
                    ElseIf sBackEndThickness = "Triple Glazed" Then
                        ' Triple glazed shapes start with a BASE GLASS rate. A value rate under
                        ' code 1678 is added only for Solar Advanced Control Low-E or Solar
                        ' Control Low-E values. Then come the glass type under 1678 with the
                        ' tempered column, a tempered key rate, and the glass type again under
                        ' 1679 when it is not Clear.
                        dPrice = dSpacers * oGlassSU.LookupPricingAttr("BASE GLASS", "1677", "-", sGlassDescriptor, iPriceBookID)   'changed from SlidingDoorPrice to GlassDescriptor 06/03/2020
                        If sBackEndValue.Contains("Solar Advanced Control Low-E") Or sBackEndValue.Contains("Solar Control Low-E") Then
                            dPrice += dSpacers * oGlassSU.LookupPricingAttr(sBackEndValue, "1678", "-", sGlassDescriptor, iPriceBookID)   'changed from SlidingDoorPrice to GlassDescriptor 06/03/2020
                        End If
                        dPrice = dPrice + (dSpacers * oGlassSU.LookupPricingAttr(sBackEndValue_Descriptor, "1678", sBackEndTempered, sGlassDescriptor, iPriceBookID))   'changed from SlidingDoorPrice to GlassDescriptor 06/03/2020 

                        ' As in the double glazed shape path, a tempered answer other than No adds
                        ' the row named by that answer.
                        If sBackEndTempered <> "No" Then
                            dPrice += dSpacers * oGlassSU.LookupPricingAttr(sBackEndTempered, "1677", "-", sGlassDescriptor, iPriceBookID)  'changed from SlidingDoorPrice to GlassDescriptor 06/03/2020 
                        End If

                        If sBackEndHighAltitude = "Yes" Then
                            dPrice += oGlassSU.LookupPricingAttr("High Altitude", "1679", "-", sGlassDescriptor, iPriceBookID)   'changed from SlidingDoorPrice to GlassDescriptor 06/03/2020 

                        End If

                        ' Here any obscure answer other than None prices the pattern unless the
                        ' pattern is Custom. There is no separate spandrel or oversize handling
                        ' and no Frosted Matte swap.
                        If sBackEndObscure <> "None" And sBackEndPattern <> "Custom" Then
                            dPrice += dSpacers * oGlassSU.LookupPricingAttr(sBackEndPattern, "1679", "-", sGlassDescriptor, iPriceBookID)   'changed from SlidingDoorPrice to GlassDescriptor 06/03/2020 
                        End If
                        If sBackEndGlassType <> "Clear" Then
                            dPrice += dSpacers * oGlassSU.LookupPricingAttr(sBackEndValue_Descriptor, "1679", "-", sGlassDescriptor, iPriceBookID)   'changed from SlidingDoorPrice to GlassDescriptor 06/03/2020 
                        End If

                    End If

                    ' The shape total is rounded before the Offset/STC bead is added. A shape with
                    ' Offset/STC thickness matches neither thickness branch, so its glass price is
                    ' only the bead charge plus any engineered add-on.
                    dPrice = Round(dPrice, 0.05, 2)
                End If
                'Remove price left by the deletion of the No Glass state
                If sBackEndValue = "No Glass" And oRectangle = True Then
                    If oIsSlidingDoor = False Then
                        dPrice = -dGlassBaseCost / 0.55
                        dPrice = Round(dPrice, 0.05, 2)
                    Else
                        dPrice = 0
                    End If
                End If

                'Glass Bead
                If sBackEndThickness = "Offset/STC" Then
                    If oRectangle = True Then
                        dPrice = dPrice + dSpacers * oGlassSU.LookupPricingAttr("Offset/STC", "1677", "-", "-", iPriceBookID)
                    Else
                        dPrice = dPrice + dSpacers * oGlassSU.LookupPricingAttr("Offset/STC", "1677", "-", "Shape", iPriceBookID)
                    End If
                End If

            End If
            ' The spacer price charges only a Black spacer; other spacer colours return 0. The
            ' tempered answer is collapsed to No or Yes for the third key, so any tempered answer
            ' other than No reads the Yes row.
            If strReturn = "Forgent Glass Spacer Price" Then
                Dim sSDPanelSpacer As String = ""
                If sBackEndTempered = "No" Then
                    sSDPanelSpacer = "No"
                Else
                    sSDPanelSpacer = "Yes"
                End If
                If sBackEndSpacer = "Black" Then
                    dPriceBack = dSpacers * oGlassSU.LookupPricingAttr(sBackEndSpacer, "1679", sSDPanelSpacer, sGlassDescriptor, iPriceBookID)
                End If
                dPriceBack = Round(dPriceBack, 0.05, 2)
            End If
            ' Only the two Glass Preserve answers are priced, per area under code 1679. Any other
            ' answer returns 0.
            If strReturn = "Forgent Glass Preserve Price" Then
                If sBackEndGlassPreserve = "Glass Preserve with Neat+ Coating" Or sBackEndGlassPreserve = "Glass Preserve without Neat+ Coating" Then
                    dPriceReturn = dSpacers * oGlassSU.LookupPricingAttr(sBackEndGlassPreserve, "1679", "-", sGlassDescriptor, iPriceBookID)
                End If
                dPriceReturn = Round(dPriceReturn, 0.05, 2)
            End If
        End If

        'Engineered Laminated Glass for Forgent
        If strReturn = "Forgent Glass Price" Then
            If sBackEndEngineeredGlass = "Yes" And sBackEndTempered = "No" And oLooseGlass = False Then

                ' Every DataAccess lookup in this block uses this fixed price book id instead of
                ' the one read from the top unit.
                iPriceBookID = 7
                ' The glazing descriptor is SGL for a Single Glazed value, INS when the thickness
                ' mentions Double and TPL when it mentions Triple. The fallback below covers other
                ' thickness answers, so Offset/STC, for example, is priced as INS.
                If sBackEndValue = "Single Glazed" Then
                    sBackEndGlassType_Descriptor = "SGL"
                ElseIf sBackEndThickness.Contains("Double") Then
                    sBackEndGlassType_Descriptor = "INS"
                ElseIf sBackEndThickness.Contains("Triple") Then
                    sBackEndGlassType_Descriptor = "TPL"
                End If
                'Adds ability for Modular Insulating Glass to be lookedup in ENG GLASS tree - 2021.03.05
                If sBackEndGlassType_Descriptor = "" Then
                    If sBackEndValue = "Single Glazed" Then
                        sBackEndGlassType_Descriptor = "SGL"
                    Else
                        sBackEndGlassType_Descriptor = "INS"
                    End If
                End If

                ' The pane thickness picks the third key: a pane answer containing 4.7 or 5.7
                ' selects 1/4, and any other selects 1/8. Single glazing checks the exterior pane
                ' only, insulated glass checks both panes, and triple glazing always uses 1/4.
                If sBackEndGlassType_Descriptor = "SGL" Then
                    If sBackEndExteriorPane.Contains("4.7") Or sBackEndExteriorPane.Contains("5.7") Then
                        sBackEndGlassSpacerDescriptor = "1/4"
                    Else
                        sBackEndGlassSpacerDescriptor = "1/8"
                    End If
                    ' Each engineered rate is multiplied by the area factor and passed through
                    ' Round with arguments 1 and 2 before it is added, so it is rounded separately
                    ' from the base glass total.
                    Dim dAddPriceSGL As Double = DataAccess.LookupPricingAttr(sBackEndGlassType_Descriptor, "543", sBackEndGlassSpacerDescriptor, "-", iPriceBookID)
                    dPrice = dPrice + Round(dSpacers * dAddPriceSGL, 1, 2)
                End If
                If sBackEndGlassType_Descriptor = "INS" Or sBackEndGlassType_Descriptor = "HK" Then
                    If sBackEndExteriorPane.Contains("4.7") Or sBackEndExteriorPane.Contains("5.7") Or sBackEndInteriorPane.Contains("4.7") Or sBackEndInteriorPane.Contains("5.7") Then
                        sBackEndGlassSpacerDescriptor = "1/4"
                    Else
                        sBackEndGlassSpacerDescriptor = "1/8"
                    End If
                    Dim dAddPriceINS As Double = DataAccess.LookupPricingAttr(sBackEndGlassType_Descriptor, "543", sBackEndGlassSpacerDescriptor, "-", iPriceBookID)
                    dPrice = dPrice + Round(dSpacers * dAddPriceINS, 1, 2)
                End If
                If sBackEndGlassType_Descriptor = "TPL" Then
                    sBackEndGlassSpacerDescriptor = "1/4"
                    Dim dAddPriceTPL As Double = DataAccess.LookupPricingAttr(sBackEndGlassType_Descriptor, "543", sBackEndGlassSpacerDescriptor, "-", iPriceBookID)
                    dPrice = dPrice + Round(dSpacers * dAddPriceTPL, 1, 2)
                End If
            End If
        End If

        ' The impact total is built for any series and any glass type. The base impact charge
        ' needs one of the four Missile D zone 3 or zone 4 answers, and the unit must not be a
        ' sliding door, sliding door transom, exterior door or swinging door transom.
        If strReturn = "Forgent Glass Impact Price" Then
            If oRectangle = True Then
                If (sBackEndImpact = "Impact Missile D - Zone 4" Or sBackEndImpact = "Impact Missile D - Zone 4 - Not Rated" Or sBackEndImpact = "Impact Missile D - Zone 3" Or sBackEndImpact = "Impact Missile D - Zone 3 - Not Rated") And Not (oIsSlidingDoor Or oIsSlidingDoorTransom Or oIsExteriorDoor Or oIsSwingingDoorTransom) Then
                    ' PriceZone holds one value, so at most one of the five zone blocks runs. The
                    ' zone's number suffix joins a PVB prefix when the glass type text contains
                    ' PVB, or SGP otherwise, to form a key such as PVB15 or SGP15. Rectangles pass
                    ' a dash as the third key.
                    If PriceZone = "FORGENT-IP10" Then
                        If sGlassTypeValue.Contains("PVB") Then
                            dPriceImpact = dSpacers * oCommon.LookupPricingAttr("PVB10", "1697", "-", "-", iPriceBookID)
                        Else
                            dPriceImpact = dSpacers * oCommon.LookupPricingAttr("SGP10", "1697", "-", "-", iPriceBookID)
                        End If
                        ' The oversize check uses the glass subunit's own size, not the split
                        ' opening area. For example, 72 by 90 glass is 6480 / 144 = 45 square
                        ' feet, which is over 40. In this call dPrice starts at 0, because only
                        ' the glass price and base price calls fill it, so here it collects just the
                        ' extra interlayer charge that is added into the impact total.
                        If sBackEndGlassType.StartsWith("Lami") And (dGlassWidth * dGlassHeight) / 144 > 40 Then
                            If sGlassTypeValue.Contains("PVB") Then
                                Dim dAddlPVBCost As Double = dSpacers * oGlassSU.LookupPricingAttr("PVB10", "1697", "-", "-", iPriceBookID)
                                dPrice += dAddlPVBCost
                            Else
                                Dim dAddlSGPCost As Double = dSpacers * oGlassSU.LookupPricingAttr("SGP10", "1697", "-", "-", iPriceBookID)
                                dPrice += dAddlSGPCost
                            End If
                        End If
                    End If
                    If PriceZone = "FORGENT-IP15" Then
                        If sGlassTypeValue.Contains("PVB") Then
                            dPriceImpact = dSpacers * oCommon.LookupPricingAttr("PVB15", "1697", "-", "-", iPriceBookID)
                        Else
                            dPriceImpact = dSpacers * oCommon.LookupPricingAttr("SGP15", "1697", "-", "-", iPriceBookID)
                        End If
                        If sBackEndGlassType.StartsWith("Lami") And (dGlassWidth * dGlassHeight) / 144 > 40 Then
                            If sGlassTypeValue.Contains("PVB") Then
                                Dim dAddlPVBCost As Double = dSpacers * oGlassSU.LookupPricingAttr("PVB15", "1697", "-", "-", iPriceBookID)
                                dPrice += dAddlPVBCost
                            Else
                                Dim dAddlSGPCost As Double = dSpacers * oGlassSU.LookupPricingAttr("SGP15", "1697", "-", "-", iPriceBookID)
                                dPrice += dAddlSGPCost
                            End If
                        End If
                    End If
                    If PriceZone = "FORGENT-IP20" Then
                        If sGlassTypeValue.Contains("PVB") Then
                            dPriceImpact = dSpacers * oCommon.LookupPricingAttr("PVB20", "1697", "-", "-", iPriceBookID)
                        Else
                            dPriceImpact = dSpacers * oCommon.LookupPricingAttr("SGP20", "1697", "-", "-", iPriceBookID)
                        End If
                        If sBackEndGlassType.StartsWith("Lami") And (dGlassWidth * dGlassHeight) / 144 > 40 Then
                            If sGlassTypeValue.Contains("PVB") Then
                                Dim dAddlPVBCost As Double = dSpacers * oGlassSU.LookupPricingAttr("PVB20", "1697", "-", "-", iPriceBookID)
                                dPrice += dAddlPVBCost
                            Else
                                Dim dAddlSGPCost As Double = dSpacers * oGlassSU.LookupPricingAttr("SGP20", "1697", "-", "-", iPriceBookID)
                                dPrice += dAddlSGPCost
                            End If
                        End If
                    End If
                    If PriceZone = "FORGENT-IP25" Then
                        If sGlassTypeValue.Contains("PVB") Then
                            dPriceImpact = dSpacers * oCommon.LookupPricingAttr("PVB25", "1697", "-", "-", iPriceBookID)
                        Else
                            dPriceImpact = dSpacers * oCommon.LookupPricingAttr("SGP25", "1697", "-", "-", iPriceBookID)
                        End If
                        If sBackEndGlassType.StartsWith("Lami") And (dGlassWidth * dGlassHeight) / 144 > 40 Then
                            If sGlassTypeValue.Contains("PVB") Then
                                Dim dAddlPVBCost As Double = dSpacers * oGlassSU.LookupPricingAttr("PVB25", "1697", "-", "-", iPriceBookID)
                                dPrice += dAddlPVBCost
                            Else
                                Dim dAddlSGPCost As Double = dSpacers * oGlassSU.LookupPricingAttr("SGP25", "1697", "-", "-", iPriceBookID)
                                dPrice += dAddlSGPCost
                            End If
                        End If
                    End If
                    If PriceZone = "FORGENT-IP30" Then
                        If sGlassTypeValue.Contains("PVB") Then
                            dPriceImpact = dSpacers * oCommon.LookupPricingAttr("PVB30", "1697", "-", "-", iPriceBookID)
                        Else
                            dPriceImpact = dSpacers * oCommon.LookupPricingAttr("SGP30", "1697", "-", "-", iPriceBookID)
                        End If
                        If sBackEndGlassType.StartsWith("Lami") And (dGlassWidth * dGlassHeight) / 144 > 40 Then
                            If sGlassTypeValue.Contains("PVB") Then
                                Dim dAddlPVBCost As Double = dSpacers * oGlassSU.LookupPricingAttr("PVB30", "1697", "-", "-", iPriceBookID)
                                dPrice += dAddlPVBCost
                            Else
                                Dim dAddlSGPCost As Double = dSpacers * oGlassSU.LookupPricingAttr("SGP30", "1697", "-", "-", iPriceBookID)
                                dPrice += dAddlSGPCost
                            End If
                        End If
                    End If
                End If
            Else
                If (sBackEndImpact = "Impact Missile D - Zone 4" Or sBackEndImpact = "Impact Missile D - Zone 4 - Not Rated" Or sBackEndImpact = "Impact Missile D - Zone 3" Or sBackEndImpact = "Impact Missile D - Zone 3 - Not Rated") And Not (oIsSlidingDoor Or oIsSlidingDoorTransom Or oIsExteriorDoor Or oIsSwingingDoorTransom) Then 'If shape
                    ' Shapes use the same zone keys and oversize rules as rectangles but pass
                    ' Shape as the third key, so they read their own impact rows.
                    If PriceZone = "FORGENT-IP10" Then
                        If sGlassTypeValue.Contains("PVB") Then
                            dPriceImpact = dSpacers * oCommon.LookupPricingAttr("PVB10", "1697", "Shape", "-", iPriceBookID)
                        Else
                            dPriceImpact = dSpacers * oCommon.LookupPricingAttr("SGP10", "1697", "Shape", "-", iPriceBookID)
                        End If
                        If sBackEndGlassType.StartsWith("Lami") And (dGlassWidth * dGlassHeight) / 144 > 40 Then
                            If sGlassTypeValue.Contains("PVB") Then
                                Dim dAddlPVBCost As Double = dSpacers * oGlassSU.LookupPricingAttr("PVB10", "1697", "Shape", "-", iPriceBookID)
                                dPrice += dAddlPVBCost
                            Else
                                Dim dAddlSGPCost As Double = dSpacers * oGlassSU.LookupPricingAttr("SGP10", "1697", "Shape", "-", iPriceBookID)
                                dPrice += dAddlSGPCost
                            End If
                        End If
                    End If
                    If PriceZone = "FORGENT-IP15" Then
                        If sGlassTypeValue.Contains("PVB") Then
                            dPriceImpact = dSpacers * oCommon.LookupPricingAttr("PVB15", "1697", "Shape", "-", iPriceBookID)
                        Else
                            dPriceImpact = dSpacers * oCommon.LookupPricingAttr("SGP15", "1697", "Shape", "-", iPriceBookID)
                        End If
                        If sBackEndGlassType.StartsWith("Lami") And (dGlassWidth * dGlassHeight) / 144 > 40 Then
                            If sGlassTypeValue.Contains("PVB") Then
                                Dim dAddlPVBCost As Double = dSpacers * oGlassSU.LookupPricingAttr("PVB15", "1697", "Shape", "-", iPriceBookID)
                                dPrice += dAddlPVBCost
                            Else
                                Dim dAddlSGPCost As Double = dSpacers * oGlassSU.LookupPricingAttr("SGP15", "1697", "Shape", "-", iPriceBookID)
                                dPrice += dAddlSGPCost
                            End If
                        End If
                    End If
                    If PriceZone = "FORGENT-IP20" Then
                        If sGlassTypeValue.Contains("PVB") Then
                            dPriceImpact = dSpacers * oCommon.LookupPricingAttr("PVB20", "1697", "Shape", "-", iPriceBookID)
                        Else
                            dPriceImpact = dSpacers * oCommon.LookupPricingAttr("SGP20", "1697", "Shape", "-", iPriceBookID)
                        End If
                        If sBackEndGlassType.StartsWith("Lami") And (dGlassWidth * dGlassHeight) / 144 > 40 Then
                            If sGlassTypeValue.Contains("PVB") Then
                                Dim dAddlPVBCost As Double = dSpacers * oGlassSU.LookupPricingAttr("PVB20", "1697", "Shape", "-", iPriceBookID)
                                dPrice += dAddlPVBCost
                            Else
                                Dim dAddlSGPCost As Double = dSpacers * oGlassSU.LookupPricingAttr("SGP20", "1697", "Shape", "-", iPriceBookID)
                                dPrice += dAddlSGPCost
                            End If
                        End If
                    End If
                    If PriceZone = "FORGENT-IP25" Then
                        If sGlassTypeValue.Contains("PVB") Then
                            dPriceImpact = dSpacers * oCommon.LookupPricingAttr("PVB25", "1697", "Shape", "-", iPriceBookID)
                        Else
                            dPriceImpact = dSpacers * oCommon.LookupPricingAttr("SGP25", "1697", "Shape", "-", iPriceBookID)
                        End If
                        If sBackEndGlassType.StartsWith("Lami") And (dGlassWidth * dGlassHeight) / 144 > 40 Then
                            If sGlassTypeValue.Contains("PVB") Then
                                Dim dAddlPVBCost As Double = dSpacers * oGlassSU.LookupPricingAttr("PVB25", "1697", "Shape", "-", iPriceBookID)
                                dPrice += dAddlPVBCost
                            Else
                                Dim dAddlSGPCost As Double = dSpacers * oGlassSU.LookupPricingAttr("SGP25", "1697", "Shape", "-", iPriceBookID)
                                dPrice += dAddlSGPCost
                            End If
                        End If
                    End If
                    If PriceZone = "FORGENT-IP30" Then
                        If sGlassTypeValue.Contains("PVB") Then
                            dPriceImpact = dSpacers * oCommon.LookupPricingAttr("PVB30", "1697", "Shape", "-", iPriceBookID)
                        Else
                            dPriceImpact = dSpacers * oCommon.LookupPricingAttr("SGP30", "1697", "Shape", "-", iPriceBookID)
                        End If
                        If sBackEndGlassType.StartsWith("Lami") And (dGlassWidth * dGlassHeight) / 144 > 40 Then
                            If sGlassTypeValue.Contains("PVB") Then
                                Dim dAddlPVBCost As Double = dSpacers * oGlassSU.LookupPricingAttr("PVB30", "1697", "Shape", "-", iPriceBookID)
                                dPrice += dAddlPVBCost
                            Else
                                Dim dAddlSGPCost As Double = dSpacers * oGlassSU.LookupPricingAttr("SGP30", "1697", "Shape", "-", iPriceBookID)
                                dPrice += dAddlSGPCost
                            End If
                        End If
                    End If
                End If
            End If

            ' The White Hue charge is read under code 1698 with PVB or SGP as the third key, and a
            ' glass type containing neither leaves it at 0. It is charged whether or not the
            ' Missile D conditions above were met.
            If sBackEndLaminateColor = "White Hue Obscure Laminate" Then
                If sGlassTypeValue.Contains("PVB") Then
                    dPriceWhiteHue = dSpacers * oCommon.LookupPricingAttr("WhiteHue", "1698", "PVB", "-", iPriceBookID)
                End If
                If sGlassTypeValue.Contains("SGP") Then
                    dPriceWhiteHue = dSpacers * oCommon.LookupPricingAttr("WhiteHue", "1698", "SGP", "-", iPriceBookID)
                End If
            End If

            'Forgent Tinted Laminate
            If sBackEndLaminateColor = "Bronze Tint" Or sBackEndLaminateColor = "Grey Tint" Or sBackEndLaminateColor = "Green Tint" Then
                Dim sTintColorBackEndDescriptor As String = ""
                If sBackEndLaminateColor = "Bronze Tint" Then
                    sTintColorBackEndDescriptor = "Bronze"
                ElseIf sBackEndLaminateColor = "Grey Tint" Then
                    sTintColorBackEndDescriptor = "Grey"
                ElseIf sBackEndLaminateColor = "Green Tint" Then
                    sTintColorBackEndDescriptor = "Green"
                End If
                If oRectangle = True Then
                    dPrice += dSpacers * oGlassSU.LookupPricingAttr(sTintColorBackEndDescriptor, "1679", sBackEndTempered, sGlassDescriptor, iPriceBookID) 'changed from SlidingDoorPrice to GlassDescriptor 06/03/2020 
                Else
                    dPrice += dSpacers * oGlassSU.LookupPricingAttr(sTintColorBackEndDescriptor, "1679", "-", sGlassDescriptor, iPriceBookID) 'changed from SlidingDoorPrice to GlassDescriptor 06/03/2020 
                End If
            End If

            ' For example, an impact base of 120, a White Hue charge of 0 and extras of 35 give
            ' 155 before the final Round call.
            dPriceImpactTotal = dPriceImpact + dPriceWhiteHue + dPrice
            dPriceImpactTotal = Round(dPriceImpactTotal, 1, 2)
        End If

        ' Glass Price and Base Price return the same accumulator. A strReturn matching no case
        ' reaches the end of the function, which returns the Single default of 0.
        Select Case strReturn
            Case "Forgent Glass Price"
                Return dPrice
            Case "Forgent Glass Preserve Price"
                Return dPriceReturn
            Case "Forgent Glass Base Price"
                Return dPrice
            Case "Forgent Glass Spacer Price"
                Return dPriceBack
            Case "Forgent Glass Impact Price"
                Return dPriceImpactTotal
        End Select

    End Function

#End Region

End Class
