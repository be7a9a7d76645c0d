' Defines WindowInfo_PB7, a data-only record nested privately inside GeneratedScript_Pricing, so
' only code within that class can create or read it. It declares no constructor, methods or
' properties: every member is a public field, and all its state lives in whichever instance the
' calling pricing code holds. Each instance couples one AWindow reference with a series number,
' three enum classifications, a long run of paired Boolean flags, Question objects with their
' answers grouped under QuestionGroup fields, and Dimension objects with their values. Because it
' is a class, passing an instance shares it, so a change made through one variable is seen by
' every holder. Nothing here requires any order of writes or reads.
Partial Public Class GeneratedScript_Pricing
	Inherits NonCS_Pricing

	Partial Private Class WindowInfo_PB7
		''' <summary>
		''' Holds one unit's answers and flags for pricing, all as public fields with no properties
		''' and no checks. Each value is whatever the last writer stored, and no combination of
		''' flags is enforced. oWindow and every Question, QuestionGroup and Dimension reference
		''' start as Nothing until assigned.
		''' </summary>
		Public oWindow As AWindow
		''' <summary>
		''' iSeriesID is an Integer that starts at 0, so a series of 0 cannot be told apart from one
		''' never stored. Any value from -2,147,483,648 to 2,147,483,647 fits, negatives included,
		''' and nothing in this class checks it against oWindow or against the product-type enums.
		''' </summary>
		Public iSeriesID As Integer
		''' <summary>
		''' Each enum field (iShape, iPType, iBasePType, iPConf) starts at its underlying value 0 on
		''' a new instance. That holds whether or not 0 is a named member of the enum, so an
		''' unassigned field can read as a value no caller chose.
		''' </summary>
		Public iShape As WindowTypes
		''' <summary>
		''' Enum fields accept values that are not named members: CType(99, ProductTypes) converts
		''' without an exception even when 99 is undefined. A Select Case over iPType or iBasePType
		''' therefore needs a Case Else, and [Enum].IsDefined is the way to test a value before
		''' relying on it.
		''' </summary>
		Public iPType As ProductTypes
		''' <summary>
		''' iBasePType is stored apart from iPType, and nothing here copies one into the other. The
		''' two can differ, so read the one the pricing step actually means.
		''' </summary>
		Public iBasePType As ProductTypes
		''' <summary>
		''' iPConf is written independently of iPType, iBasePType and iShape. Any mix of the four
		''' values can therefore be stored here, whether or not the rest of the program treats that
		''' mix as valid.
		''' </summary>
		Public iPConf As ProductConfigurations
		''' <summary>
		''' bIsRadius is a lone Boolean with no CFNotSet_ partner, so its False covers both "not
		''' radius" and "never assigned". This class also keeps it apart from the radius-head,
		''' special-radius and radius-add flag pairs, from iShape, and from the radius answer in the
		''' extrusion group. Any of these can disagree with it.
		''' </summary>
		Public bIsRadius As Boolean
		''' <summary>
		''' iCustomSizing is a plain Integer starting at 0. It is not tied to CF_IsCustomSizeUnit,
		''' CF_IsCustomWidthUnit or CF_IsCustomHeightUnit, so those flags and this number can
		''' disagree.
		''' </summary>
		Public iCustomSizing As Integer

		''' <summary>
		''' Every flag is a pair of Booleans, a CFNotSet_ field and a CF_ field, and both start
		''' False. A CF_ value of False cannot tell "evaluated as false" from "never assigned", so
		''' consult the matching CFNotSet_ field too. Whatever writes one field of a pair has to
		''' keep the other consistent, because nothing here links them.
		''' </summary>
		Public CFNotSet_IsExteriorDoor As Boolean
		''' <summary>
		''' Each pair has four states, written here as (CFNotSet_, CF_). A new instance reads
		''' (False, False), and writers can also produce (False, True), (True, False) and (True,
		''' True). The code here gives none of them a meaning, so a reader that checks only the CF_
		''' field treats (False, False) and (True, False) alike.
		''' </summary>
		Public CF_IsExteriorDoor As Boolean

		''' <summary>
		''' CF_IsFoldingDoorOrWindow is its own field, not worked out from CF_IsFoldingDoor or
		''' CF_IsFoldingWindow. The three can disagree unless whoever fills them keeps them in line.
		''' </summary>
		Public CFNotSet_IsFoldingDoorOrWindow As Boolean
		''' <summary>
		''' For example, after a writer sets only the folding-door flag to True, this field still
		''' reads its default False. A reader that tests only this field then misses the folding
		''' door.
		''' </summary>
		Public CF_IsFoldingDoorOrWindow As Boolean

		Public CFNotSet_IsInteriorDoor As Boolean
		''' <summary>
		''' The interior-door flag stands apart from the exterior-door flag, the general door flag,
		''' and the swinging, bypass, pocket and bifold interior-door flags declared further down. A
		''' unit can read as interior and exterior at once, or as a swinging interior door while
		''' this flag is False.
		''' </summary>
		Public CF_IsInteriorDoor As Boolean

		Public CFNotSet_IsLiftandSlide As Boolean
		''' <summary>
		''' The lift-and-slide, multi-slide and sliding-door flags are separate pairs, and none of
		''' them is derived from another. A unit can carry all three or none.
		''' </summary>
		Public CF_IsLiftandSlide As Boolean

		Public CFNotSet_IsMultiSlide As Boolean
		Public CF_IsMultiSlide As Boolean

		Public CFNotSet_IsStandardSizeBay As Boolean
		Public CF_IsStandardSizeBay As Boolean

		Public CFNotSet_IsStandardSizeBow As Boolean
		Public CF_IsStandardSizeBow As Boolean

		Public CFNotSet_IsSubUnitIncludedUnit As Boolean
		Public CF_IsSubUnitIncludedUnit As Boolean

		Public CFNotSet_IsVinyl As Boolean
		Public CF_IsVinyl As Boolean

		Public CFNotSet_IsVistaLuxe As Boolean
		Public CF_IsVistaLuxe As Boolean

		Public CFNotSet_UseFormulaBasedPricing As Boolean
		''' <summary>
		''' Formula-based pricing is one of several route flags on this object, alongside
		''' CF_GeoPrice, CF_ExtPrice, CF_RunCollectionPricing and CF_RunNewCSBase. Nothing here
		''' ranks them or makes them exclusive. Where several are True, the order in which a reader
		''' tests them decides which route it takes.
		''' </summary>
		Public CF_UseFormulaBasedPricing As Boolean

		Public CFNotSet_IsForgent As Boolean
		Public CF_IsForgent As Boolean

		''' <summary>
		''' The single, double, triple and quad sliding flags are independent Booleans, and nothing
		''' here makes them exclusive. More than one can be True at once, or none.
		''' </summary>
		Public CFNotSet_IsSingleSliding As Boolean
		''' <summary>
		''' The sliding flags here and the slider flags declared later are different fields with
		''' similar names. Setting CF_IsSingleSliding leaves CF_IsSingleSlider untouched, so code
		''' has to read whichever pair it means.
		''' </summary>
		Public CF_IsSingleSliding As Boolean

		Public CFNotSet_IsDoubleSliding As Boolean
		Public CF_IsDoubleSliding As Boolean

		Public CFNotSet_IsTripleSliding As Boolean
		Public CF_IsTripleSliding As Boolean

		Public CFNotSet_IsQuadSliding As Boolean
		Public CF_IsQuadSliding As Boolean

		Public CFNotSet_IsMiteredCorner As Boolean
		Public CF_IsMiteredCorner As Boolean

		Public CFNotSet_IsTiltTurn As Boolean
		''' <summary>
		''' CF_IsTiltTurn and CF_IsMultiWideTiltTurn are separate pairs. A multi-wide tilt-turn unit
		''' can have this one False unless its writer sets both.
		''' </summary>
		Public CF_IsTiltTurn As Boolean

		Public CFNotSet_IsDoorTransom As Boolean
		''' <summary>
		''' Door transoms are spread over several pairs, including the sliding, swinging and
		''' casement-profile door-transom flags. Each is independent, so a unit marked as a sliding
		''' door transom can read False here. A test for "any door transom" has to check every such
		''' pair.
		''' </summary>
		Public CF_IsDoorTransom As Boolean

		Public CFNotSet_IsSlidingDoorTransom As Boolean
		Public CF_IsSlidingDoorTransom As Boolean

		Public CFNotSet_IsOtherMilenixItem As Boolean
		Public CF_IsOtherMilenixItem As Boolean

		Public CFNotSet_IsOtherMilenixPart As Boolean
		Public CF_IsOtherMilenixPart As Boolean

		Public CFNotSet_IsCGIMyQ As Boolean
		Public CF_IsCGIMyQ As Boolean

		Public CFNotSet_IsSubUnitIncludedFrame As Boolean
		Public CF_IsSubUnitIncludedFrame As Boolean

		Public CFNotSet_IsCasementAwningTransom As Boolean
		Public CF_IsCasementAwningTransom As Boolean

		Public CFNotSet_IsKlearVue As Boolean
		Public CF_IsKlearVue As Boolean

		Public CFNotSet_IsLooseGlass As Boolean
		Public CF_IsLooseGlass As Boolean

		Public CFNotSet_UseStandardVinylBasePrice As Boolean
		''' <summary>
		''' CF_UseStandardVinylBasePrice is not tied to CF_IsVinyl. A unit can ask for the standard
		''' vinyl base price while its vinyl flag is False, or the reverse.
		''' </summary>
		Public CF_UseStandardVinylBasePrice As Boolean

		Public CFNotSet_IsCasement As Boolean
		''' <summary>
		''' CF_IsCasement is one of several casement pairs, alongside CF_IsCasementProduct, the bay
		''' and bow casement flags, and the French and inswing casement flags. None is computed from
		''' another, so a casement bay can read False here.
		''' </summary>
		Public CF_IsCasement As Boolean

		Public CFNotSet_IsCasementBay As Boolean
		Public CF_IsCasementBay As Boolean

		Public CFNotSet_IsCasementBow As Boolean
		Public CF_IsCasementBow As Boolean

		Public CFNotSet_IsCasementAwningPicture As Boolean
		Public CF_IsCasementAwningPicture As Boolean

		Public CFNotSet_IsAwning As Boolean
		Public CF_IsAwning As Boolean

		Public CFNotSet_IsOversized As Boolean
		''' <summary>
		''' CF_IsOversized is stored apart from the oversized vinyl double-hung flag and the two
		''' oversized "priced as picture" flags. Setting one of those does not make this field True.
		''' </summary>
		Public CF_IsOversized As Boolean

		''' <summary>
		''' Same rule as the sliding flags: the single, double, triple and picture slider flags are
		''' not exclusive, and nothing forces exactly one to be set.
		''' </summary>
		Public CFNotSet_IsSingleSlider As Boolean
		Public CF_IsSingleSlider As Boolean

		Public CFNotSet_IsDoubleSlider As Boolean
		Public CF_IsDoubleSlider As Boolean

		Public CFNotSet_IsTripleSlider As Boolean
		Public CF_IsTripleSlider As Boolean

		Public CFNotSet_IsPictureSlider As Boolean
		Public CF_IsPictureSlider As Boolean

		Public CFNotSet_IsSingleHungStudio As Boolean
		Public CF_IsSingleHungStudio As Boolean

		Public CFNotSet_IsSingleHungBay As Boolean
		Public CF_IsSingleHungBay As Boolean

		Public CFNotSet_IsDoubleHungStudio As Boolean
		Public CF_IsDoubleHungStudio As Boolean

		Public CFNotSet_IsDoubleHungBay As Boolean
		Public CF_IsDoubleHungBay As Boolean

		Public CFNotSet_IsDoubleHungTransom As Boolean
		Public CF_IsDoubleHungTransom As Boolean

		Public CFNotSet_IsSingleHungTransom As Boolean
		Public CF_IsSingleHungTransom As Boolean

		Public CFNotSet_IsSingleHung As Boolean
		''' <summary>
		''' CF_IsSingleHung is stored apart from the studio, bay, transom and group variants, and
		''' from the double/single-hung combination flags. Setting CF_IsSingleHungBay, for instance,
		''' does not make this field True.
		''' </summary>
		Public CF_IsSingleHung As Boolean

		Public CFNotSet_IsBasement As Boolean
		Public CF_IsBasement As Boolean

		Public CFNotSet_IsStandardKlearVue As Boolean
		Public CF_IsStandardKlearVue As Boolean

		Public CFNotSet_IsDoubleHung As Boolean
		''' <summary>
		''' Three separate pairs describe double hung at different breadths: this one,
		''' CF_IsDHProduct and CF_IsDHGroup. They are filled independently, so they can differ for a
		''' given unit, and a change to one has to be mirrored by hand.
		''' </summary>
		Public CF_IsDoubleHung As Boolean

		Public CFNotSet_IsStandardRoundTop As Boolean
		Public CF_IsStandardRoundTop As Boolean

		Public CFNotSet_IsHalfRound As Boolean
		Public CF_IsHalfRound As Boolean

		Public CFNotSet_IsEyebrow As Boolean
		Public CF_IsEyebrow As Boolean

		Public CFNotSet_IsQuarterRound As Boolean
		Public CF_IsQuarterRound As Boolean

		Public CFNotSet_IsSwingingDoorTransom As Boolean
		Public CF_IsSwingingDoorTransom As Boolean

		Public CFNotSet_IsEllipse As Boolean
		''' <summary>
		''' The shape flags (ellipse, half round, eyebrow, quarter round, gothic, octagon,
		''' rectangle, other shape) are separate Booleans, while iShape is a single enum. Nothing
		''' here derives the flags from iShape or iShape from the flags, so the two descriptions of
		''' shape can contradict each other.
		''' </summary>
		Public CF_IsEllipse As Boolean

		Public CFNotSet_IsLooseFrame As Boolean
		Public CF_IsLooseFrame As Boolean

		Public CFNotSet_IsWindquestSHPricedAsUI As Boolean
		Public CF_IsWindquestSHPricedAsUI As Boolean

		''' <summary>
		''' CF_IsOneWide, CF_IsTwoWide, CF_IsThreeWide and CF_IsFourWide are separate fields with no
		''' link between them. A unit can carry several or none of them.
		''' </summary>
		Public CFNotSet_IsOneWide As Boolean
		Public CF_IsOneWide As Boolean

		Public CFNotSet_IsSlidingDoor As Boolean
		''' <summary>
		''' CF_IsSlidingDoor does not imply CF_IsDoor in this class. Each keeps its own value, so a
		''' sliding door can read False on the general door flag.
		''' </summary>
		Public CF_IsSlidingDoor As Boolean

		Public CFNotSet_Is4500 As Boolean
		Public CF_Is4500 As Boolean

		Public CFNotSet_GeoPrice As Boolean
		Public CF_GeoPrice As Boolean

		Public CFNotSet_IsCasementProduct As Boolean
		Public CF_IsCasementProduct As Boolean

		Public CFNotSet_KVWPocketReplacement As Boolean
		Public CF_KVWPocketReplacement As Boolean

		Public CFNotSet_IsSpecialRadius As Boolean
		Public CF_IsSpecialRadius As Boolean

		Public CFNotSet_IsRectangle As Boolean
		Public CF_IsRectangle As Boolean

		Public CFNotSet_IsCompleteUnit As Boolean
		''' <summary>
		''' CF_IsCompleteUnit is not cleared by any loose-part flag, and the loose sash, screen,
		''' grille, combination, jambliner and sill flags are not cleared by it. A unit can
		''' therefore read as complete and as a loose part at the same time.
		''' </summary>
		Public CF_IsCompleteUnit As Boolean

		Public CFNotSet_IsLooseSash As Boolean
		Public CF_IsLooseSash As Boolean

		Public CFNotSet_IsLooseScreen As Boolean
		Public CF_IsLooseScreen As Boolean

		Public CFNotSet_IsLooseGrille As Boolean
		Public CF_IsLooseGrille As Boolean

		Public CFNotSet_IsLooseCombination As Boolean
		Public CF_IsLooseCombination As Boolean

		Public CFNotSet_IsLooseJambliner As Boolean
		Public CF_IsLooseJambliner As Boolean

		Public CFNotSet_IsTwoWide As Boolean
		Public CF_IsTwoWide As Boolean

		Public CFNotSet_IsSubUnitIncludedSash As Boolean
		Public CF_IsSubUnitIncludedSash As Boolean

		Public CFNotSet_IsCornerSection As Boolean
		Public CF_IsCornerSection As Boolean

		Public CFNotSet_IsPivotDoor As Boolean
		Public CF_IsPivotDoor As Boolean

		Public CFNotSet_IsVistaLuxeAL As Boolean
		Public CF_IsVistaLuxeAL As Boolean

		Public CFNotSet_IsComponentPartsSillOnly As Boolean
		Public CF_IsComponentPartsSillOnly As Boolean

		Public CFNotSet_IsSashKit As Boolean
		''' <summary>
		''' CF_IsSashKit, CF_IsComponentPartKit and CF_IsComponentPartsPDLKit are three separate
		''' pairs. None is computed from the others.
		''' </summary>
		Public CF_IsSashKit As Boolean

		''' <summary>
		''' The sub-unit position flags (top, bottom, left, right, the centers and the "All"
		''' variants) are all separate. CF_IsSUAll is not computed from the side flags, and the side
		''' flags are not set from it.
		''' </summary>
		Public CFNotSet_IsSUTop As Boolean
		Public CF_IsSUTop As Boolean

		Public CFNotSet_IsSUBottom As Boolean
		Public CF_IsSUBottom As Boolean

		Public CFNotSet_IsSULeft As Boolean
		Public CF_IsSULeft As Boolean

		Public CFNotSet_IsSURight As Boolean
		Public CF_IsSURight As Boolean

		Public CFNotSet_IsPocketWindow As Boolean
		Public CF_IsPocketWindow As Boolean

		Public CFNotSet_IsSURightCenter As Boolean
		Public CF_IsSURightCenter As Boolean

		Public CFNotSet_IsSULeftCenter As Boolean
		Public CF_IsSULeftCenter As Boolean

		Public CFNotSet_IsMagnum As Boolean
		Public CF_IsMagnum As Boolean

		Public CFNotSet_IsOWClassic As Boolean
		Public CF_IsOWClassic As Boolean

		Public CFNotSet_IsMajestaDH As Boolean
		Public CF_IsMajestaDH As Boolean

		Public CFNotSet_IsLooseAstragal As Boolean
		Public CF_IsLooseAstragal As Boolean

		Public CFNotSet_IsLooseStationaryAstragal As Boolean
		Public CF_IsLooseStationaryAstragal As Boolean

		Public CFNotSet_IsComponentParts As Boolean
		''' <summary>
		''' The general component-parts flag is not derived from its specific kinds (hardware,
		''' frame, sash, casings, stops, weatherstrip and so on). For example,
		''' CF_IsComponentPartsHardware True with CF_IsComponentParts False is a state this class
		''' accepts.
		''' </summary>
		Public CF_IsComponentParts As Boolean

		Public CFNotSet_IsComponentPartsHardware As Boolean
		Public CF_IsComponentPartsHardware As Boolean

		Public CFNotSet_IsSubUnitIncludedComponentParts As Boolean
		Public CF_IsSubUnitIncludedComponentParts As Boolean

		Public CFNotSet_IsComponentPartsFrameComponents As Boolean
		Public CF_IsComponentPartsFrameComponents As Boolean

		Public CFNotSet_IsComponentPartsSashComponents As Boolean
		Public CF_IsComponentPartsSashComponents As Boolean

		Public CFNotSet_IsComponentPartsExtCasing As Boolean
		Public CF_IsComponentPartsExtCasing As Boolean

		Public CFNotSet_IsComponentPartsIntCasing As Boolean
		Public CF_IsComponentPartsIntCasing As Boolean

		Public CFNotSet_IsComponentPartsStopsOperatorCover As Boolean
		Public CF_IsComponentPartsStopsOperatorCover As Boolean

		Public CFNotSet_IsComponentPartsStops As Boolean
		Public CF_IsComponentPartsStops As Boolean

		Public CFNotSet_IsComponentPartsWeatherstrip As Boolean
		''' <summary>
		''' CF_IsComponentPartsWeatherstrip and CF_IsLinealWeatherstrip are different pairs, and the
		''' glazing-bead pairs that follow work the same way. One being True says nothing about the
		''' other.
		''' </summary>
		Public CF_IsComponentPartsWeatherstrip As Boolean

		Public CFNotSet_IsLinealWeatherstrip As Boolean
		Public CF_IsLinealWeatherstrip As Boolean

		Public CFNotSet_IsComponentPartsGlazingBead As Boolean
		Public CF_IsComponentPartsGlazingBead As Boolean

		Public CFNotSet_IsLinealGlazingBead As Boolean
		Public CF_IsLinealGlazingBead As Boolean

		Public CFNotSet_IsComponentPartsExtensionJambs As Boolean
		Public CF_IsComponentPartsExtensionJambs As Boolean

		Public CFNotSet_IsLinealBulkParts As Boolean
		Public CF_IsLinealBulkParts As Boolean

		Public CFNotSet_IsComponentPartsOtherComponent As Boolean
		Public CF_IsComponentPartsOtherComponent As Boolean

		Public CFNotSet_TurnedOff As Boolean
		''' <summary>
		''' CF_TurnedOff has no effect on any other field in this class. When it is True, every
		''' flag, answer and dimension keeps its value, and it is up to the reader to decide what to
		''' skip.
		''' </summary>
		Public CF_TurnedOff As Boolean

		Public CFNotSet_IsStandAloneComponentPartsWoodPart As Boolean
		Public CF_IsStandAloneComponentPartsWoodPart As Boolean

		Public CFNotSet_IsStandAloneComponentParts As Boolean
		''' <summary>
		''' CF_IsStandAloneComponentParts is separate from the stand-alone kinds such as glass,
		''' screen, panel insert, extrusion, stain, wood part and door handle sets. A specific
		''' stand-alone flag can be True while this general one stays False.
		''' </summary>
		Public CF_IsStandAloneComponentParts As Boolean

		Public CFNotSet_IsStandAloneComponentPartsGlass As Boolean
		Public CF_IsStandAloneComponentPartsGlass As Boolean

		Public CFNotSet_IsStandAloneComponentPartsPanelInsert As Boolean
		Public CF_IsStandAloneComponentPartsPanelInsert As Boolean

		Public CFNotSet_IsStandAloneComponentPartsScreen As Boolean
		Public CF_IsStandAloneComponentPartsScreen As Boolean

		Public CFNotSet_IsStandAloneComponentPartsVinylExtrusion As Boolean
		Public CF_IsStandAloneComponentPartsVinylExtrusion As Boolean

		Public CFNotSet_IsStandAloneComponentPartsAluminumExtrusion As Boolean
		Public CF_IsStandAloneComponentPartsAluminumExtrusion As Boolean

		Public CFNotSet_IsStandAloneComponentPartsStain As Boolean
		Public CF_IsStandAloneComponentPartsStain As Boolean

		''' <summary>
		''' The ten complementary-item selections are numbered fields, not an array, so no loop or
		''' index can walk them. Adding an eleventh item means declaring a new pair and touching
		''' every place that reads the others.
		''' </summary>
		Public CFNotSet_ComplementaryItems1Selected As Boolean
		Public CF_ComplementaryItems1Selected As Boolean

		Public CFNotSet_ComplementaryItems2Selected As Boolean
		Public CF_ComplementaryItems2Selected As Boolean

		Public CFNotSet_ComplementaryItems3Selected As Boolean
		Public CF_ComplementaryItems3Selected As Boolean

		Public CFNotSet_ComplementaryItems4Selected As Boolean
		Public CF_ComplementaryItems4Selected As Boolean

		Public CFNotSet_ComplementaryItems5Selected As Boolean
		Public CF_ComplementaryItems5Selected As Boolean

		Public CFNotSet_ComplementaryItems6Selected As Boolean
		Public CF_ComplementaryItems6Selected As Boolean

		Public CFNotSet_ComplementaryItems7Selected As Boolean
		Public CF_ComplementaryItems7Selected As Boolean

		Public CFNotSet_ComplementaryItems8Selected As Boolean
		Public CF_ComplementaryItems8Selected As Boolean

		Public CFNotSet_ComplementaryItems9Selected As Boolean
		Public CF_ComplementaryItems9Selected As Boolean

		Public CFNotSet_ComplementaryItems10Selected As Boolean
		''' <summary>
		''' Counting selections takes ten separate If tests. With items 2 and 7 True and the rest
		''' False the count is 2, but only if every one of the ten fields is tested: a field left
		''' out of the tests silently drops out of the total.
		''' </summary>
		Public CF_ComplementaryItems10Selected As Boolean

		Public CFNotSet_IsCustomProcessUnit As Boolean
		Public CF_IsCustomProcessUnit As Boolean

		Public CFNotSet_IsCopperUnit As Boolean
		Public CF_IsCopperUnit As Boolean

		Public CFNotSet_IsScreenDeductRequired As Boolean
		''' <summary>
		''' CF_IsScreenDeductRequired and CF_IsScreenAddRequired are independent pairs. Both can be
		''' True at once, and nothing here makes a screen add and a screen deduct exclusive.
		''' </summary>
		Public CF_IsScreenDeductRequired As Boolean

		Public CFNotSet_IsScreenAddRequired As Boolean
		Public CF_IsScreenAddRequired As Boolean

		Public CFNotSet_IsLaminateScreen As Boolean
		Public CF_IsLaminateScreen As Boolean

		Public CFNotSet_IsAnodizedScreen As Boolean
		Public CF_IsAnodizedScreen As Boolean

		Public CFNotSet_IsSpringScreenConversionKit As Boolean
		Public CF_IsSpringScreenConversionKit As Boolean

		Public CFNotSet_IsWoodWrapScreen As Boolean
		''' <summary>
		''' The screen material and finish flags (laminate, anodized, spring conversion kit, wood
		''' wrap, wood screen, standard coating color) are each their own pair. More than one can be
		''' True for one unit.
		''' </summary>
		Public CF_IsWoodWrapScreen As Boolean

		Public CFNotSet_IsDoor As Boolean
		''' <summary>
		''' CF_IsDoor and CF_IsWindow are not opposites. Both can be True, or both False, since each
		''' pair is written on its own.
		''' </summary>
		Public CF_IsDoor As Boolean

		Public CFNotSet_IsWoodScreen As Boolean
		Public CF_IsWoodScreen As Boolean

		Public CFNotSet_IsWindow As Boolean
		Public CF_IsWindow As Boolean

		Public CFNotSet_IsRadiusHead As Boolean
		Public CF_IsRadiusHead As Boolean

		Public CFNotSet_IsVentCSGroup As Boolean
		Public CF_IsVentCSGroup As Boolean

		Public CFNotSet_IsGothic As Boolean
		Public CF_IsGothic As Boolean

		Public CFNotSet_NeedStdRadiusAdd As Boolean
		Public CF_NeedStdRadiusAdd As Boolean

		Public CFNotSet_IsRadiusInSquareOut As Boolean
		Public CF_IsRadiusInSquareOut As Boolean

		Public CFNotSet_IsComponentPartsPDLKit As Boolean
		Public CF_IsComponentPartsPDLKit As Boolean

		Public CFNotSet_IsStandardVinylSegHead As Boolean
		Public CF_IsStandardVinylSegHead As Boolean

		Public CFNotSet_IsSpecialGeoStat As Boolean
		Public CF_IsSpecialGeoStat As Boolean

		Public CFNotSet_IsLatitude As Boolean
		Public CF_IsLatitude As Boolean

		''' <summary>
		''' CF_IsLooseFrameOrSash is stored apart from CF_IsLooseFrame and CF_IsLooseSash and is not
		''' worked out from them. A change to either of those does not update it.
		''' </summary>
		Public CFNotSet_IsLooseFrameOrSash As Boolean
		Public CF_IsLooseFrameOrSash As Boolean

		Public CFNotSet_IsImpact As Boolean
		Public CF_IsImpact As Boolean

		Public CFNotSet_IsWindquest As Boolean
		Public CF_IsWindquest As Boolean

		Public CFNotSet_IsCustomSizeUnit As Boolean
		Public CF_IsCustomSizeUnit As Boolean

		Public CFNotSet_IsFrenchCasement As Boolean
		Public CF_IsFrenchCasement As Boolean

		Public CFNotSet_IsOversizedAwnPricedAsPicture As Boolean
		Public CF_IsOversizedAwnPricedAsPicture As Boolean

		Public CFNotSet_IsFrenchCSpricedAsCS As Boolean
		Public CF_IsFrenchCSpricedAsCS As Boolean

		Public CFNotSet_IsOversizedCsPricedAsPicture As Boolean
		Public CF_IsOversizedCsPricedAsPicture As Boolean

		Public CFNotSet_IsInswingCasement As Boolean
		''' <summary>
		''' CF_IsInswingFrenchCasement is its own pair, not the AND of CF_IsInswingCasement and
		''' CF_IsFrenchCasement. Any of the three can be True while the others are False.
		''' </summary>
		Public CF_IsInswingCasement As Boolean

		Public CFNotSet_IsInswingFrenchCasement As Boolean
		Public CF_IsInswingFrenchCasement As Boolean

		Public CFNotSet_IsSubUnitIncludedScreen As Boolean
		Public CF_IsSubUnitIncludedScreen As Boolean

		Public CFNotSet_IsGAireAdjustedCutDownCharges As Boolean
		Public CF_IsGAireAdjustedCutDownCharges As Boolean

		Public CFNotSet_IsGAireNoCutDown4Wide As Boolean
		Public CF_IsGAireNoCutDown4Wide As Boolean

		Public CFNotSet_IsGAireNoCutDownHeight As Boolean
		Public CF_IsGAireNoCutDownHeight As Boolean

		Public CFNotSet_IsFourWide As Boolean
		Public CF_IsFourWide As Boolean

		Public CFNotSet_IsThreeWide As Boolean
		Public CF_IsThreeWide As Boolean

		Public CFNotSet_IsApprovedOctagonVent As Boolean
		Public CF_IsApprovedOctagonVent As Boolean

		Public CFNotSet_InsulatedGlassUnit As Boolean
		Public CF_InsulatedGlassUnit As Boolean

		''' <summary>
		''' The "without balances" and "with balances" flags are each stored apart from CF_IsSUAll,
		''' CF_IsSULeft and CF_IsSURight. Setting one never clears or sets its counterpart.
		''' </summary>
		Public CFNotSet_IsSUAllwithoutBalances As Boolean
		Public CF_IsSUAllwithoutBalances As Boolean

		Public CFNotSet_IsSULeftwithoutBalances As Boolean
		Public CF_IsSULeftwithoutBalances As Boolean

		Public CFNotSet_IsSURightwithoutBalances As Boolean
		Public CF_IsSURightwithoutBalances As Boolean

		Public CFNotSet_IsDoubleSingleHungStudio As Boolean
		Public CF_IsDoubleSingleHungStudio As Boolean

		Public CFNotSet_IsSpecialGeo As Boolean
		Public CF_IsSpecialGeo As Boolean

		Public CFNotSet_IsStudioOfDHSHBay As Boolean
		Public CF_IsStudioOfDHSHBay As Boolean

		Public CFNotSet_IsDoubleSingleHungTransom As Boolean
		Public CF_IsDoubleSingleHungTransom As Boolean

		Public CFNotSet_NewKDoor1CutDown As Boolean
		Public CF_NewKDoor1CutDown As Boolean

		Public CFNotSet_NewKDoor2CutDown As Boolean
		Public CF_NewKDoor2CutDown As Boolean

		Public CFNotSet_IsRemodbyCustomSizeForPricingException As Boolean
		Public CF_IsRemodbyCustomSizeForPricingException As Boolean

		Public CFNotSet_CsmtProfileDoorTransom As Boolean
		Public CF_CsmtProfileDoorTransom As Boolean

		Public CFNotSet_IsInswgCSpricedAsCS As Boolean
		''' <summary>
		''' The "priced as" flags each stand alone: French casement as casement, inswing casement as
		''' casement, oversized awning or casement as picture, and stationary inswing casement as
		''' picture. Two of them can be True for one unit, each naming a different price basis, so
		''' the reader decides which to honor.
		''' </summary>
		Public CF_IsInswgCSpricedAsCS As Boolean

		Public CFNotSet_IsAllStat As Boolean
		Public CF_IsAllStat As Boolean

		Public CFNotSet_RunNewCSBase As Boolean
		Public CF_RunNewCSBase As Boolean

		Public CFNotSet_IsCustomHeightUnit As Boolean
		''' <summary>
		''' CF_IsCustomHeightUnit and CF_IsCustomWidthUnit are independent of each other and of
		''' CF_IsCustomSizeUnit. Setting both height and width to True does not set the size flag.
		''' </summary>
		Public CF_IsCustomHeightUnit As Boolean

		Public CFNotSet_IsDHGroup As Boolean
		''' <summary>
		''' CF_IsDHGroup and CF_IsSHGroup are separate pairs, and nothing here stops both from being
		''' True for the same unit.
		''' </summary>
		Public CF_IsDHGroup As Boolean

		Public CFNotSet_IsSHGroup As Boolean
		Public CF_IsSHGroup As Boolean

		Public CFNotSet_IsCustomWidthUnit As Boolean
		Public CF_IsCustomWidthUnit As Boolean

		Public CFNotSet_MultiWideCasementPricing As Boolean
		Public CF_MultiWideCasementPricing As Boolean

		Public CFNotSet_IsOctagon As Boolean
		Public CF_IsOctagon As Boolean

		Public CFNotSet_IsVivante As Boolean
		Public CF_IsVivante As Boolean

		Public CFNotSet_IsRemodSize As Boolean
		Public CF_IsRemodSize As Boolean

		Public CFNotSet_IsStatInswgCSpricedAsPict As Boolean
		Public CF_IsStatInswgCSpricedAsPict As Boolean

		Public CFNotSet_IsFSCSlidingDoor As Boolean
		Public CF_IsFSCSlidingDoor As Boolean

		Public CFNotSet_IsTeutonicEntranceDoor As Boolean
		Public CF_IsTeutonicEntranceDoor As Boolean

		Public CFNotSet_IsFrenchHinged As Boolean
		Public CF_IsFrenchHinged As Boolean

		Public CFNotSet_IsFieldService As Boolean
		Public CF_IsFieldService As Boolean

		Public CFNotSet_IsVentCSAWGroup As Boolean
		Public CF_IsVentCSAWGroup As Boolean

		Public CFNotSet_IsSUAll As Boolean
		Public CF_IsSUAll As Boolean

		Public CFNotSet_IsSULeftwithBalances As Boolean
		Public CF_IsSULeftwithBalances As Boolean

		Public CFNotSet_IsSURightwithBalances As Boolean
		Public CF_IsSURightwithBalances As Boolean

		Public CFNotSet_IsBaldwin As Boolean
		Public CF_IsBaldwin As Boolean

		Public CFNotSet_IsLooseSill As Boolean
		Public CF_IsLooseSill As Boolean

		Public CFNotSet_IsInactiveSash As Boolean
		Public CF_IsInactiveSash As Boolean

		Public CFNotSet_IsStandAloneComponentPartsDoorHandleSets As Boolean
		Public CF_IsStandAloneComponentPartsDoorHandleSets As Boolean

		Public CFNotSet_IsNewKDoorPanels As Boolean
		Public CF_IsNewKDoorPanels As Boolean

		Public CFNotSet_IsFoldingDoor As Boolean
		Public CF_IsFoldingDoor As Boolean

		Public CFNotSet_IsFoldingWindow As Boolean
		Public CF_IsFoldingWindow As Boolean

		Public CFNotSet_PriceVinylSlidingDoorHandleColor As Boolean
		Public CF_PriceVinylSlidingDoorHandleColor As Boolean

		Public CFNotSet_IsInteriorSwingingDoor As Boolean
		Public CF_IsInteriorSwingingDoor As Boolean

		Public CFNotSet_IsInteriorByPassDoor As Boolean
		Public CF_IsInteriorByPassDoor As Boolean

		Public CFNotSet_IsInteriorPocketDoor As Boolean
		Public CF_IsInteriorPocketDoor As Boolean

		Public CFNotSet_IsComponentPartKit As Boolean
		Public CF_IsComponentPartKit As Boolean

		Public CFNotSet_IsWideStiles As Boolean
		Public CF_IsWideStiles As Boolean

		Public CFNotSet_IsSULeftandRightScreenInserts As Boolean
		Public CF_IsSULeftandRightScreenInserts As Boolean

		Public CFNotSet_IsSULeftScreenInsert As Boolean
		Public CF_IsSULeftScreenInsert As Boolean

		Public CFNotSet_IsSURightScreenInsert As Boolean
		Public CF_IsSURightScreenInsert As Boolean

		Public CFNotSet_IsSUBottomScreenInsert As Boolean
		Public CF_IsSUBottomScreenInsert As Boolean

		Public CFNotSet_IsSUCompleteCombination As Boolean
		Public CF_IsSUCompleteCombination As Boolean

		Public CFNotSet_IsSUAllGlassInserts As Boolean
		Public CF_IsSUAllGlassInserts As Boolean

		Public CFNotSet_IsSULeftandRightGlassInserts As Boolean
		Public CF_IsSULeftandRightGlassInserts As Boolean

		Public CFNotSet_IsSUTopGlassInsert As Boolean
		Public CF_IsSUTopGlassInsert As Boolean

		Public CFNotSet_IsSULeftGlassInsert As Boolean
		Public CF_IsSULeftGlassInsert As Boolean

		Public CFNotSet_IsSUCenterGlassInsert As Boolean
		Public CF_IsSUCenterGlassInsert As Boolean

		Public CFNotSet_IsSURightGlassInsert As Boolean
		Public CF_IsSURightGlassInsert As Boolean

		Public CFNotSet_IsSUBottomGlassInsert As Boolean
		Public CF_IsSUBottomGlassInsert As Boolean

		Public CFNotSet_IsGeometric As Boolean
		Public CF_IsGeometric As Boolean

		Public CFNotSet_IsDirectSet As Boolean
		Public CF_IsDirectSet As Boolean

		Public CFNotSet_IsBowBay As Boolean
		Public CF_IsBowBay As Boolean

		Public CFNotSet_MultiWideXjmbPricing As Boolean
		Public CF_MultiWideXjmbPricing As Boolean

		Public CFNotSet_IsFirstOfMultiWideCS As Boolean
		Public CF_IsFirstOfMultiWideCS As Boolean

		Public CFNotSet_ExtPrice As Boolean
		''' <summary>
		''' CF_ExtPrice, CF_ExtJambPriceRequired and CF_UnitUses2Extension are three unrelated pairs
		''' in this class. A unit can require an extension jamb price with CF_ExtPrice False.
		''' </summary>
		Public CF_ExtPrice As Boolean

		Public CFNotSet_IsStdScreenCoatingColor As Boolean
		Public CF_IsStdScreenCoatingColor As Boolean

		Public CFNotSet_IsOversizedVinylDH As Boolean
		Public CF_IsOversizedVinylDH As Boolean

		Public CFNotSet_IsDHProduct As Boolean
		Public CF_IsDHProduct As Boolean

		Public CFNotSet_IsBasicJamb As Boolean
		Public CF_IsBasicJamb As Boolean

		Public CFNotSet_ExtJambPriceRequired As Boolean
		Public CF_ExtJambPriceRequired As Boolean

		Public CFNotSet_IsMultiWideTiltTurn As Boolean
		Public CF_IsMultiWideTiltTurn As Boolean

		Public CFNotSet_IsBay As Boolean
		Public CF_IsBay As Boolean

		Public CFNotSet_UnitUses2Extension As Boolean
		Public CF_UnitUses2Extension As Boolean

		Public CFNotSet_IsInteriorBifoldDoor As Boolean
		Public CF_IsInteriorBifoldDoor As Boolean

		Public CFNotSet_IsLooseHeadSillTrack As Boolean
		Public CF_IsLooseHeadSillTrack As Boolean

		Public CFNotSet_IsOtherShape As Boolean
		Public CF_IsOtherShape As Boolean

		Public CFNotSet_IsCustomUnit As Boolean
		Public CF_IsCustomUnit As Boolean

		Public CFNotSet_IsSpecialOrderItem As Boolean
		Public CF_IsSpecialOrderItem As Boolean

		Public CFNotSet_MultiplyManualPriceByQuantity As Boolean
		''' <summary>
		''' The only quantities held on this object are QV49 and QV274, two separate Singles. This
		''' flag does not say which of them applies, and it does not link to either one.
		''' </summary>
		Public CF_MultiplyManualPriceByQuantity As Boolean

		Public CFNotSet_RunCollectionPricing As Boolean
		Public CF_RunCollectionPricing As Boolean

		Public CFNotSet_IsFSCSlidingDoorTransom As Boolean
		Public CF_IsFSCSlidingDoorTransom As Boolean

		Public CFNotSet_IsBaldwinHandleUpgrade As Boolean
		Public CF_IsBaldwinHandleUpgrade As Boolean

		Public CFNotSet_IsBaldwinFinishUpgrade As Boolean
		Public CF_IsBaldwinFinishUpgrade As Boolean

		Public CFNotSet_IsFSCExteriorDoor As Boolean
		Public CF_IsFSCExteriorDoor As Boolean

		Public CFNotSet_IsAshleyNorton As Boolean
		Public CF_IsAshleyNorton As Boolean

		''' <summary>
		''' Each question is kept as a Question object plus a separate QV answer field, and this
		''' class never syncs the two. The answer can be stale if only the Question changes. String
		''' answers start as Nothing, so calling a member such as Trim or Length before assignment
		''' throws NullReferenceException. The numbers in these names are not contiguous (2, 3, 16,
		''' 17...), so do not compute one field's number from another's position.
		''' </summary>
		Public Group1_Unit As QuestionGroup
		''' <summary>
		''' Answer strings start as Nothing, and VB's = operator treats Nothing as equal to "".
		''' QV2_Unit_SideliteOperationAnswer = "" is therefore True on a new instance, while
		''' .Equals("") on it throws. The default comparison is also case-sensitive, so "Yes" =
		''' "YES" is False.
		''' </summary>
		Public Q2_Unit_SideliteOperation As Question
		Public QV2_Unit_SideliteOperationAnswer As String
		Public Q3_Unit_FrameType As Question
		Public QV3_Unit_FrameTypeAnswer As String
		Public Q16_Unit_PricingLookup As Question
		Public QV16_Unit_PricingLookupAnswer As String
		Public Q17_Unit_NominalSize As Question
		''' <summary>
		''' The nominal-size answer is a String kept apart from the numeric frame width and height
		''' values. Nothing here checks that it agrees with DV19 or DV27.
		''' </summary>
		Public QV17_Unit_NominalSizeAnswer As String
		Public Q18_Unit_CenterPicture As Question
		Public QV18_Unit_CenterPictureAnswer As String
		Public Q20_Unit_Hinging As Question
		''' <summary>
		''' The hinging answer and the reverse-operation answer are separate strings. A reversed
		''' unit can carry either hinging value, and neither answer updates the other.
		''' </summary>
		Public QV20_Unit_HingingAnswer As String
		Public Q21_Unit_Vintage As Question
		Public QV21_Unit_VintageAnswer As String
		Public Q24_Unit_Operation As Question
		Public QV24_Unit_OperationAnswer As String
		Public Q28_Unit_SashMaterial As Question
		Public QV28_Unit_SashMaterialAnswer As String
		Public Q29_Unit_FrameThickness As Question
		Public QV29_Unit_FrameThicknessAnswer As String
		Public Q30_Unit_PanelStyle As Question
		Public QV30_Unit_PanelStyleAnswer As String
		Public Q32_Unit_WhichPanelStyles As Question
		Public QV32_Unit_WhichPanelStylesAnswer As String
		Public Q33_Unit_PanelType As Question
		Public QV33_Unit_PanelTypeAnswer As String
		Public Q35_Unit_Model As Question
		Public QV35_Unit_ModelAnswer As String
		Public Q39_Unit_UnitType As Question
		''' <summary>
		''' The unit-type answer is free text and is not tied to iShape, iPType or iBasePType. The
		''' enums and this string can describe different units.
		''' </summary>
		Public QV39_Unit_UnitTypeAnswer As String
		Public Q45_Unit_ComponentPartType As Question
		Public QV45_Unit_ComponentPartTypeAnswer As String
		Public Q76_Unit_SubUnitType As Question
		''' <summary>
		''' The sub-unit type answer is a String that is not linked to the CF_IsSU position and
		''' insert flags. A sub-unit type can be stored while every one of those flags stays False.
		''' </summary>
		Public QV76_Unit_SubUnitTypeAnswer As String
		Public Q93_Unit_FireRating As Question
		Public QV93_Unit_FireRatingAnswer As String
		Public Q96_Unit_UnitPackage As Question
		Public QV96_Unit_UnitPackageAnswer As String
		Public Q103_Unit_StopProfile As Question
		Public QV103_Unit_StopProfileAnswer As String
		Public Q106_Unit_12BottomRail As Question
		Public QV106_Unit_12BottomRailAnswer As String
		Public Q111_Unit_ReplacementItem As Question
		Public QV111_Unit_ReplacementItemAnswer As String
		Public Q126_Unit_SashConstruction As Question
		Public QV126_Unit_SashConstructionAnswer As String
		Public Q155_Unit_PanelThickness As Question
		Public QV155_Unit_PanelThicknessAnswer As String
		Public Q184_Unit_ReverseOperation As Question
		Public QV184_Unit_ReverseOperationAnswer As String
		Public Q186_Unit_BothSashStationary As Question
		''' <summary>
		''' This answer is kept apart from CF_IsAllStat. A "both sash stationary" answer does not
		''' set that flag, and the flag does not set this answer.
		''' </summary>
		Public QV186_Unit_BothSashStationaryAnswer As String
		Public Q258_Unit_WhichPiece As Question
		Public QV258_Unit_WhichPieceAnswer As String
		Public Q264_Unit_FrameAssembly As Question
		Public QV264_Unit_FrameAssemblyAnswer As String
		Public Q267_Unit_AdditionalUnitNotes As Question
		''' <summary>
		''' The additional-notes answer is free text with no length limit or trimming applied here.
		''' It can hold line breaks or leading spaces exactly as written.
		''' </summary>
		Public QV267_Unit_AdditionalUnitNotesAnswer As String
		''' <summary>
		''' Species, finish and color answers are per part (frame, sash, screen, casing, extension
		''' jamb and so on). Each answer is independent, and a unit-wide answer such as QV208 is not
		''' copied into the per-part fields here.
		''' </summary>
		Public Group10_SpeciesFinishColor As QuestionGroup
		Public Q11_SpeciesFinishColor_ExtensionJambHeadandorSeatBoardSpecies As Question
		Public QV11_SpeciesFinishColor_ExtensionJambHeadandorSeatBoardSpeciesAnswer As String
		Public Q12_SpeciesFinishColor_ExtensionJambHeadandorSeatBoardFinish As Question
		Public QV12_SpeciesFinishColor_ExtensionJambHeadandorSeatBoardFinishAnswer As String
		Public Q73_SpeciesFinishColor_ScreenColor As Question
		Public QV73_SpeciesFinishColor_ScreenColorAnswer As String
		Public Q74_SpeciesFinishColor_ExteriorColor As Question
		Public QV74_SpeciesFinishColor_ExteriorColorAnswer As String
		Public Q144_SpeciesFinishColor_ExteriorSashFinish As Question
		Public QV144_SpeciesFinishColor_ExteriorSashFinishAnswer As String
		Public Q169_SpeciesFinishColor_ExteriorCoating As Question
		Public QV169_SpeciesFinishColor_ExteriorCoatingAnswer As String
		Public Q192_SpeciesFinishColor_CombinationColor As Question
		Public QV192_SpeciesFinishColor_CombinationColorAnswer As String
		Public Q197_SpeciesFinishColor_Fingerjoints As Question
		Public QV197_SpeciesFinishColor_FingerjointsAnswer As String
		Public Q198_SpeciesFinishColor_FingerjointExteriorMullCasing As Question
		Public QV198_SpeciesFinishColor_FingerjointExteriorMullCasingAnswer As String
		Public Q201_SpeciesFinishColor_WireBrushedFrame As Question
		Public QV201_SpeciesFinishColor_WireBrushedFrameAnswer As String
		Public Q204_SpeciesFinishColor_GridsInAirspaceBarColor As Question
		Public QV204_SpeciesFinishColor_GridsInAirspaceBarColorAnswer As String
		Public Q205_SpeciesFinishColor_SaddleMaterial As Question
		Public QV205_SpeciesFinishColor_SaddleMaterialAnswer As String
		Public Q206_SpeciesFinishColor_InteriorSashFinish As Question
		Public QV206_SpeciesFinishColor_InteriorSashFinishAnswer As String
		Public Q207_SpeciesFinishColor_ChangeSpecies As Question
		''' <summary>
		''' The change-species answer does not alter QV208 or any per-part species answer. Whatever
		''' QV207 holds, the species fields keep their own values.
		''' </summary>
		Public QV207_SpeciesFinishColor_ChangeSpeciesAnswer As String
		Public Q208_SpeciesFinishColor_Species As Question
		Public QV208_SpeciesFinishColor_SpeciesAnswer As String
		Public Q209_SpeciesFinishColor_SashSpecies As Question
		Public QV209_SpeciesFinishColor_SashSpeciesAnswer As String
		Public Q210_SpeciesFinishColor_FrameSpecies As Question
		Public QV210_SpeciesFinishColor_FrameSpeciesAnswer As String
		Public Q211_SpeciesFinishColor_ExtensionJambSpecies As Question
		Public QV211_SpeciesFinishColor_ExtensionJambSpeciesAnswer As String
		Public Q212_SpeciesFinishColor_InteriorCasingAccessoriesSpecies As Question
		Public QV212_SpeciesFinishColor_InteriorCasingAccessoriesSpeciesAnswer As String
		Public Q213_SpeciesFinishColor_StopSpecies As Question
		Public QV213_SpeciesFinishColor_StopSpeciesAnswer As String
		Public Q214_SpeciesFinishColor_PocketFillerSpecies As Question
		Public QV214_SpeciesFinishColor_PocketFillerSpeciesAnswer As String
		Public Q215_SpeciesFinishColor_InteriorFrameNosingCoverSpecies As Question
		Public QV215_SpeciesFinishColor_InteriorFrameNosingCoverSpeciesAnswer As String
		Public Q216_SpeciesFinishColor_ScreenSpecies As Question
		Public QV216_SpeciesFinishColor_ScreenSpeciesAnswer As String
		Public Q217_SpeciesFinishColor_ExteriorCasingAccessoriesSpecies As Question
		Public QV217_SpeciesFinishColor_ExteriorCasingAccessoriesSpeciesAnswer As String
		Public Q218_SpeciesFinishColor_JamblinerCover As Question
		Public QV218_SpeciesFinishColor_JamblinerCoverAnswer As String
		Public Q219_SpeciesFinishColor_ExtensionJambFinish As Question
		Public QV219_SpeciesFinishColor_ExtensionJambFinishAnswer As String
		Public Q220_SpeciesFinishColor_InteriorColor As Question
		Public QV220_SpeciesFinishColor_InteriorColorAnswer As String
		Public Q221_SpeciesFinishColor_InteriorFrameColor As Question
		Public QV221_SpeciesFinishColor_InteriorFrameColorAnswer As String
		Public Q222_SpeciesFinishColor_InteriorSashColor As Question
		Public QV222_SpeciesFinishColor_InteriorSashColorAnswer As String
		Public Q223_SpeciesFinishColor_InteriorDividedLiteBarColor As Question
		Public QV223_SpeciesFinishColor_InteriorDividedLiteBarColorAnswer As String
		Public Q225_SpeciesFinishColor_InteriorFilmFrameColor As Question
		Public QV225_SpeciesFinishColor_InteriorFilmFrameColorAnswer As String
		Public Q226_SpeciesFinishColor_InteriorFilmSashColor As Question
		Public QV226_SpeciesFinishColor_InteriorFilmSashColorAnswer As String
		Public Q227_SpeciesFinishColor_ScreenFinishColor As Question
		Public QV227_SpeciesFinishColor_ScreenFinishColorAnswer As String
		Public Q228_SpeciesFinishColor_UnitFinish As Question
		Public QV228_SpeciesFinishColor_UnitFinishAnswer As String
		Public Q229_SpeciesFinishColor_UnitColor As Question
		Public QV229_SpeciesFinishColor_UnitColorAnswer As String
		Public Q230_SpeciesFinishColor_ExteriorFrameColor As Question
		Public QV230_SpeciesFinishColor_ExteriorFrameColorAnswer As String
		Public Q231_SpeciesFinishColor_ExteriorSashColor As Question
		Public QV231_SpeciesFinishColor_ExteriorSashColorAnswer As String
		Public Q232_SpeciesFinishColor_ExteriorDividedLiteBarColor As Question
		Public QV232_SpeciesFinishColor_ExteriorDividedLiteBarColorAnswer As String
		Public Q233_SpeciesFinishColor_ExteriorHeadTrackColor As Question
		Public QV233_SpeciesFinishColor_ExteriorHeadTrackColorAnswer As String
		Public Q234_SpeciesFinishColor_ExteriorCasingAccessoriesColor As Question
		Public QV234_SpeciesFinishColor_ExteriorCasingAccessoriesColorAnswer As String
		Public Q235_SpeciesFinishColor_ExteriorFeatureColor As Question
		Public QV235_SpeciesFinishColor_ExteriorFeatureColorAnswer As String
		Public Q236_SpeciesFinishColor_ExteriorFeatureFrameColor As Question
		Public QV236_SpeciesFinishColor_ExteriorFeatureFrameColorAnswer As String
		Public Q237_SpeciesFinishColor_ExteriorFeatureSashColor As Question
		Public QV237_SpeciesFinishColor_ExteriorFeatureSashColorAnswer As String
		Public Q238_SpeciesFinishColor_ExteriorFilmFrameColor As Question
		Public QV238_SpeciesFinishColor_ExteriorFilmFrameColorAnswer As String
		Public Q239_SpeciesFinishColor_ExteriorFilmSashColor As Question
		Public QV239_SpeciesFinishColor_ExteriorFilmSashColorAnswer As String
		Public Q240_SpeciesFinishColor_ExteriorFilmCasingAccessoriesColor As Question
		''' <summary>
		''' The film and coating color answers for frame, sash and casing are stored whatever QV169
		''' or QV246 hold. A color can sit here even when those answers name no coating or feature.
		''' </summary>
		Public QV240_SpeciesFinishColor_ExteriorFilmCasingAccessoriesColorAnswer As String
		Public Q241_SpeciesFinishColor_ExteriorCoatingFrameColor As Question
		Public QV241_SpeciesFinishColor_ExteriorCoatingFrameColorAnswer As String
		Public Q242_SpeciesFinishColor_ExteriorCoatingSashColor As Question
		Public QV242_SpeciesFinishColor_ExteriorCoatingSashColorAnswer As String
		Public Q243_SpeciesFinishColor_ExteriorCoatingCasingAccessoriesColor As Question
		Public QV243_SpeciesFinishColor_ExteriorCoatingCasingAccessoriesColorAnswer As String
		Public Q245_SpeciesFinishColor_InteriorFinish As Question
		Public QV245_SpeciesFinishColor_InteriorFinishAnswer As String
		Public Q246_SpeciesFinishColor_ExteriorFeature As Question
		Public QV246_SpeciesFinishColor_ExteriorFeatureAnswer As String
		Public Q270_SpeciesFinishColor_WoodTreatment As Question
		Public QV270_SpeciesFinishColor_WoodTreatmentAnswer As String
		Public Q271_SpeciesFinishColor_FSCUnit As Question
		Public QV271_SpeciesFinishColor_FSCUnitAnswer As String
		''' <summary>
		''' Glass answers are strings like the rest. Nothing here limits them to a fixed set of
		''' values.
		''' </summary>
		Public Group22_Glass As QuestionGroup
		Public Q23_Glass_Glass As Question
		Public QV23_Glass_GlassAnswer As String
		Public Q92_Glass_GlazingBead As Question
		''' <summary>
		''' The glazing-bead answer is independent of CF_IsComponentPartsGlazingBead and
		''' CF_IsLinealGlazingBead, so a bead answer can exist for a unit whose bead flags are
		''' False.
		''' </summary>
		Public QV92_Glass_GlazingBeadAnswer As String
		Public Group25_Performance As QuestionGroup
		Public Q26_Performance_Performance As Question
		''' <summary>
		''' The performance group holds a single question with one answer string. Like the others,
		''' that answer starts as Nothing.
		''' </summary>
		Public QV26_Performance_PerformanceAnswer As String
		''' <summary>
		''' Hardware answers include counts stored as strings, for example QV140 and QV148. They
		''' must be converted before any arithmetic, and a Nothing or non-numeric value has to be
		''' handled where they are read.
		''' </summary>
		Public Group36_HardwareAccessories As QuestionGroup
		Public Q37_HardwareAccessories_Jambliner As Question
		Public QV37_HardwareAccessories_JamblinerAnswer As String
		Public Q38_HardwareAccessories_WithAstragal As Question
		Public QV38_HardwareAccessories_WithAstragalAnswer As String
		Public Q55_HardwareAccessories_UltraScreen As Question
		Public QV55_HardwareAccessories_UltraScreenAnswer As String
		Public Q56_HardwareAccessories_144Screen As Question
		Public QV56_HardwareAccessories_144ScreenAnswer As String
		Public Q67_HardwareAccessories_Screen As Question
		''' <summary>
		''' Several screen answers coexist: QV55, QV56, QV67 and the storm-window answers. Nothing
		''' here makes them agree with each other or with the screen CF flags, such as the deduct
		''' and add pair.
		''' </summary>
		Public QV67_HardwareAccessories_ScreenAnswer As String
		Public Q68_HardwareAccessories_ScreenTrack As Question
		Public QV68_HardwareAccessories_ScreenTrackAnswer As String
		Public Q69_HardwareAccessories_MeshType As Question
		Public QV69_HardwareAccessories_MeshTypeAnswer As String
		Public Q70_HardwareAccessories_ScreensApplied As Question
		Public QV70_HardwareAccessories_ScreensAppliedAnswer As String
		Public Q71_HardwareAccessories_RetractableScreenSideCover As Question
		Public QV71_HardwareAccessories_RetractableScreenSideCoverAnswer As String
		Public Q77_HardwareAccessories_StormWindowCombination As Question
		Public QV77_HardwareAccessories_StormWindowCombinationAnswer As String
		Public Q102_HardwareAccessories_ProtectiveSillCover As Question
		Public QV102_HardwareAccessories_ProtectiveSillCoverAnswer As String
		Public Q107_HardwareAccessories_HardwareColor As Question
		Public QV107_HardwareAccessories_HardwareColorAnswer As String
		Public Q108_HardwareAccessories_HandleStyle As Question
		Public QV108_HardwareAccessories_HandleStyleAnswer As String
		Public Q109_HardwareAccessories_LockType As Question
		Public QV109_HardwareAccessories_LockTypeAnswer As String
		Public Q110_HardwareAccessories_WindowHardware As Question
		Public QV110_HardwareAccessories_WindowHardwareAnswer As String
		Public Q112_HardwareAccessories_DoorHardware As Question
		Public QV112_HardwareAccessories_DoorHardwareAnswer As String
		Public Q113_HardwareAccessories_DoorHandleType As Question
		Public QV113_HardwareAccessories_DoorHandleTypeAnswer As String
		Public Q114_HardwareAccessories_Boring As Question
		Public QV114_HardwareAccessories_BoringAnswer As String
		Public Q115_HardwareAccessories_DeadlockBore As Question
		Public QV115_HardwareAccessories_DeadlockBoreAnswer As String
		Public Q116_HardwareAccessories_EdgeBore As Question
		Public QV116_HardwareAccessories_EdgeBoreAnswer As String
		Public Q117_HardwareAccessories_Mortise As Question
		Public QV117_HardwareAccessories_MortiseAnswer As String
		Public Q118_HardwareAccessories_SashLiftHandleColor As Question
		Public QV118_HardwareAccessories_SashLiftHandleColorAnswer As String
		Public Q119_HardwareAccessories_StrikeType As Question
		Public QV119_HardwareAccessories_StrikeTypeAnswer As String
		Public Q120_HardwareAccessories_HingeType As Question
		Public QV120_HardwareAccessories_HingeTypeAnswer As String
		Public Q121_HardwareAccessories_HingeColor As Question
		Public QV121_HardwareAccessories_HingeColorAnswer As String
		Public Q122_HardwareAccessories_LockHeight As Question
		Public QV122_HardwareAccessories_LockHeightAnswer As String
		Public Q123_HardwareAccessories_Backset As Question
		Public QV123_HardwareAccessories_BacksetAnswer As String
		Public Q125_HardwareAccessories_IncludeConstructionDoorPanel As Question
		Public QV125_HardwareAccessories_IncludeConstructionDoorPanelAnswer As String
		Public Q128_HardwareAccessories_TravelBag As Question
		Public QV128_HardwareAccessories_TravelBagAnswer As String
		Public Q129_HardwareAccessories_AwningMultiPointHardware As Question
		Public QV129_HardwareAccessories_AwningMultiPointHardwareAnswer As String
		Public Q133_HardwareAccessories_SecurityLockTiltTurnorInswingOnlyUnit As Question
		Public QV133_HardwareAccessories_SecurityLockTiltTurnorInswingOnlyUnitAnswer As String
		Public Q134_HardwareAccessories_FrictionLimiter As Question
		Public QV134_HardwareAccessories_FrictionLimiterAnswer As String
		Public Q135_HardwareAccessories_SashLimiterTiltOnlyHopperUnit As Question
		Public QV135_HardwareAccessories_SashLimiterTiltOnlyHopperUnitAnswer As String
		Public Q136_HardwareAccessories_CoastalHardware As Question
		Public QV136_HardwareAccessories_CoastalHardwareAnswer As String
		Public Q137_HardwareAccessories_EgressHardware As Question
		Public QV137_HardwareAccessories_EgressHardwareAnswer As String
		Public Q138_HardwareAccessories_WithHardware As Question
		Public QV138_HardwareAccessories_WithHardwareAnswer As String
		Public Q139_HardwareAccessories_BottomSashLiftHandles As Question
		Public QV139_HardwareAccessories_BottomSashLiftHandlesAnswer As String
		Public Q140_HardwareAccessories_SashLiftHandleQuantity As Question
		''' <summary>
		''' Integer.TryParse("2", n) gives 2, while "2.5", "" and Nothing each return False and
		''' leave n at 0. CInt("2.5") instead returns 2, because VB rounds halves to even, and
		''' CInt("two") throws InvalidCastException.
		''' </summary>
		Public QV140_HardwareAccessories_SashLiftHandleQuantityAnswer As String
		Public Q141_HardwareAccessories_SashLimitClips As Question
		Public QV141_HardwareAccessories_SashLimitClipsAnswer As String
		Public Q142_HardwareAccessories_ChainandPulleyandComplimentaryScrews As Question
		Public QV142_HardwareAccessories_ChainandPulleyandComplimentaryScrewsAnswer As String
		Public Q143_HardwareAccessories_OgeeLugs As Question
		Public QV143_HardwareAccessories_OgeeLugsAnswer As String
		Public Q145_HardwareAccessories_FixedSash As Question
		Public QV145_HardwareAccessories_FixedSashAnswer As String
		Public Q146_HardwareAccessories_CustodialLock As Question
		Public QV146_HardwareAccessories_CustodialLockAnswer As String
		Public Q147_HardwareAccessories_HoppeLock As Question
		Public QV147_HardwareAccessories_HoppeLockAnswer As String
		Public Q148_HardwareAccessories_AmountofCheckRailLocks As Question
		''' <summary>
		''' Integer.TryParse(" 3 ", n) succeeds with 3, because surrounding spaces are allowed by
		''' default. A value such as "3 locks" fails and leaves n at 0.
		''' </summary>
		Public QV148_HardwareAccessories_AmountofCheckRailLocksAnswer As String
		Public Q149_HardwareAccessories_Class5Balance As Question
		Public QV149_HardwareAccessories_Class5BalanceAnswer As String
		Public Q150_HardwareAccessories_Closer As Question
		Public QV150_HardwareAccessories_CloserAnswer As String
		Public Q151_HardwareAccessories_KeyedAlike As Question
		Public QV151_HardwareAccessories_KeyedAlikeAnswer As String
		Public Q153_HardwareAccessories_HalfCylinderonInactivePanel As Question
		Public QV153_HardwareAccessories_HalfCylinderonInactivePanelAnswer As String
		Public Q156_HardwareAccessories_TopFlushBolts As Question
		Public QV156_HardwareAccessories_TopFlushBoltsAnswer As String
		Public Q157_HardwareAccessories_BottomFlushBolts As Question
		''' <summary>
		''' Top and bottom flush bolts are separate answers, and their color lives in QV180 further
		''' on. A color can be stored while both bolt answers are Nothing.
		''' </summary>
		Public QV157_HardwareAccessories_BottomFlushBoltsAnswer As String
		Public Q160_HardwareAccessories_RadiusEdgePrep As Question
		Public QV160_HardwareAccessories_RadiusEdgePrepAnswer As String
		Public Q161_HardwareAccessories_PeepSite As Question
		Public QV161_HardwareAccessories_PeepSiteAnswer As String
		Public Q162_HardwareAccessories_MailslotPrep As Question
		Public QV162_HardwareAccessories_MailslotPrepAnswer As String
		Public Q163_HardwareAccessories_JambReinforcementPlate As Question
		Public QV163_HardwareAccessories_JambReinforcementPlateAnswer As String
		Public Q165_HardwareAccessories_ApplyNewStrikes As Question
		Public QV165_HardwareAccessories_ApplyNewStrikesAnswer As String
		Public Q166_HardwareAccessories_AuxiliarySecurityLock As Question
		Public QV166_HardwareAccessories_AuxiliarySecurityLockAnswer As String
		Public Q167_HardwareAccessories_OperatingHardware As Question
		Public QV167_HardwareAccessories_OperatingHardwareAnswer As String
		Public Q168_HardwareAccessories_BypassHandle As Question
		Public QV168_HardwareAccessories_BypassHandleAnswer As String
		Public Q170_HardwareAccessories_ApplyHardwareChannel As Question
		Public QV170_HardwareAccessories_ApplyHardwareChannelAnswer As String
		Public Q171_HardwareAccessories_ApplyWheels As Question
		Public QV171_HardwareAccessories_ApplyWheelsAnswer As String
		Public Q172_HardwareAccessories_ApplyEdgePull As Question
		Public QV172_HardwareAccessories_ApplyEdgePullAnswer As String
		Public Q173_HardwareAccessories_HandleEscutcheonPrep As Question
		Public QV173_HardwareAccessories_HandleEscutcheonPrepAnswer As String
		Public Q174_HardwareAccessories_FingerPullPrimaryPanel As Question
		Public QV174_HardwareAccessories_FingerPullPrimaryPanelAnswer As String
		Public Q175_HardwareAccessories_FingerPullSecondaryPanel As Question
		Public QV175_HardwareAccessories_FingerPullSecondaryPanelAnswer As String
		Public Q176_HardwareAccessories_FingerPull As Question
		''' <summary>
		''' QV176 and the primary-panel and secondary-panel finger-pull answers are independent
		''' strings. Setting a panel answer does not fill QV176.
		''' </summary>
		Public QV176_HardwareAccessories_FingerPullAnswer As String
		Public Q177_HardwareAccessories_ExteriorFingerPullPrep As Question
		Public QV177_HardwareAccessories_ExteriorFingerPullPrepAnswer As String
		Public Q178_HardwareAccessories_PrimaryPanelHardware As Question
		Public QV178_HardwareAccessories_PrimaryPanelHardwareAnswer As String
		Public Q179_HardwareAccessories_SecondaryPanelHardware As Question
		Public QV179_HardwareAccessories_SecondaryPanelHardwareAnswer As String
		Public Q180_HardwareAccessories_FlushBoltsColor As Question
		Public QV180_HardwareAccessories_FlushBoltsColorAnswer As String
		Public Q181_HardwareAccessories_RollerCatch As Question
		Public QV181_HardwareAccessories_RollerCatchAnswer As String
		Public Q182_HardwareAccessories_HardwareKit As Question
		Public QV182_HardwareAccessories_HardwareKitAnswer As String
		Public Q183_HardwareAccessories_Astragal As Question
		Public QV183_HardwareAccessories_AstragalAnswer As String
		Public Q191_HardwareAccessories_StormWindowMeshType As Question
		''' <summary>
		''' The storm-window mesh type is a different answer from QV69, so a unit can carry two
		''' different mesh answers at once.
		''' </summary>
		Public QV191_HardwareAccessories_StormWindowMeshTypeAnswer As String
		Public Q193_HardwareAccessories_StormWindowInsertGlassType As Question
		Public QV193_HardwareAccessories_StormWindowInsertGlassTypeAnswer As String
		Public Q275_HardwareAccessories_PanelAutomation As Question
		Public QV275_HardwareAccessories_PanelAutomationAnswer As String
		Public Q278_HardwareAccessories_AdditionalHandleSetstoSplitIntExtLook As Question
		Public QV278_HardwareAccessories_AdditionalHandleSetstoSplitIntExtLookAnswer As String
		Public Q279_HardwareAccessories_AdditionalDoorHandleColor As Question
		Public QV279_HardwareAccessories_AdditionalDoorHandleColorAnswer As String
		Public Q280_HardwareAccessories_AdditionalDoorHandleType As Question
		''' <summary>
		''' The additional handle-set answer and its color and type answers are separate. A color or
		''' type can be present while QV278 is Nothing.
		''' </summary>
		Public QV280_HardwareAccessories_AdditionalDoorHandleTypeAnswer As String
		''' <summary>
		''' Component-part answers sit beside the unit answers and are not cleared when the unit is
		''' not a component part. Stale values from an earlier assignment stay until overwritten.
		''' </summary>
		Public Group46_ComponentParts As QuestionGroup
		Public Q47_ComponentParts_ComponentProfile As Question
		''' <summary>
		''' Component profile and part category are unrelated strings here. A category can be stored
		''' with no profile, or the reverse.
		''' </summary>
		Public QV47_ComponentParts_ComponentProfileAnswer As String
		Public Q48_ComponentParts_PartCategory As Question
		Public QV48_ComponentParts_PartCategoryAnswer As String
		''' <summary>
		''' Unlike the other answers, this quantity is a Single with no answer string, and it starts
		''' at 0. A Single keeps about 7 significant digits: 16,777,217 reads back as 16,777,216,
		''' and 0.1 is held as 0.100000001.
		''' </summary>
		Public Q49_ComponentParts_QuantityFreeNumeric As Question
		Public QV49_ComponentParts_QuantityFloatValue As Single
		Public Q50_ComponentParts_BackbandApplied As Question
		Public QV50_ComponentParts_BackbandAppliedAnswer As String
		Public Q51_ComponentParts_BackbevelCasing As Question
		Public QV51_ComponentParts_BackbevelCasingAnswer As String
		Public Q53_ComponentParts_ForRadiusGeometricUnit As Question
		Public QV53_ComponentParts_ForRadiusGeometricUnitAnswer As String
		Public Q54_ComponentParts_Species As Question
		''' <summary>
		''' The component-parts species is separate from QV208 and from the per-part species answers
		''' in the species group, so one part can carry two species answers.
		''' </summary>
		Public QV54_ComponentParts_SpeciesAnswer As String
		Public Q62_ComponentParts_Color As Question
		Public QV62_ComponentParts_ColorAnswer As String
		Public Q63_ComponentParts_WoodPanelInsertProfile As Question
		Public QV63_ComponentParts_WoodPanelInsertProfileAnswer As String
		Public Q72_ComponentParts_ComponentProduct As Question
		Public QV72_ComponentParts_ComponentProductAnswer As String
		Public Q152_ComponentParts_KeyedAlike As Question
		Public QV152_ComponentParts_KeyedAlikeAnswer As String
		Public Q224_ComponentParts_Location As Question
		Public QV224_ComponentParts_LocationAnswer As String
		Public Q247_ComponentParts_ComponentSeries As Question
		Public QV247_ComponentParts_ComponentSeriesAnswer As String
		Public Q283_ComponentParts_InsertBeadProfile As Question
		Public QV283_ComponentParts_InsertBeadProfileAnswer As String
		''' <summary>
		''' Extrusion color answers are separate from QV62 and QV61, so the same part can carry
		''' different color answers in different groups.
		''' </summary>
		Public Group57_ExtrusionComponentParts As QuestionGroup
		Public Q58_ExtrusionComponentParts_Radius As Question
		''' <summary>
		''' The extrusion radius answer is a String and is not linked to bIsRadius. "Yes" here does
		''' not set that Boolean.
		''' </summary>
		Public QV58_ExtrusionComponentParts_RadiusAnswer As String
		Public Q59_ExtrusionComponentParts_Color As Question
		Public QV59_ExtrusionComponentParts_ColorAnswer As String
		Public Group60_VinylExtrusionComponentParts As QuestionGroup
		Public Q61_VinylExtrusionComponentParts_Color As Question
		Public QV61_VinylExtrusionComponentParts_ColorAnswer As String
		''' <summary>
		''' Internal-use answers live on the same object as customer answers. Nothing here keeps
		''' them from being written or read by the same code paths.
		''' </summary>
		Public Group64_InternalUse As QuestionGroup
		Public Q65_InternalUse_ApproveSizeLimitations As Question
		''' <summary>
		''' The size-approval answer is a String that is not connected to DV19 or DV27, and no size
		''' limit is checked in this class.
		''' </summary>
		Public QV65_InternalUse_ApproveSizeLimitationsAnswer As String
		Public Q66_InternalUse_CustomUnitApproval As Question
		Public QV66_InternalUse_CustomUnitApprovalAnswer As String
		Public Q268_InternalUse_OrderChange As Question
		Public QV268_InternalUse_OrderChangeAnswer As String
		Public Group104_PTAC As QuestionGroup
		Public Q105_PTAC_PTACLouver As Question
		''' <summary>
		''' The PTAC group holds one question with one answer, which starts as Nothing like every
		''' other String answer.
		''' </summary>
		Public QV105_PTAC_PTACLouverAnswer As String
		''' <summary>
		''' QV274 is a second quantity, stored apart from QV49, and also starts at 0. The two are
		''' never reconciled here.
		''' </summary>
		Public Group273_Part As QuestionGroup
		Public Q274_Part_QuantityFreeNumeric As Question
		''' <summary>
		''' An unset quantity and an entered 0 both read 0 here. Converting with CInt rounds halves
		''' to even, so CInt(2.5F) is 2 and CInt(3.5F) is 4, while Fix(2.7F) truncates to 2.
		''' </summary>
		Public QV274_Part_QuantityFloatValue As Single
		''' <summary>
		''' Frame width and height are Singles starting at 0. Dividing by an unset or zero dimension
		''' in Single arithmetic gives a result, not an exception: 36 / 0 is +Infinity and 0 / 0 is
		''' NaN. Either can flow silently into a price. A width entered as 36.1 is held as
		''' 36.0999985, so an equality test against the Double 36.1 is False.
		''' </summary>
		Public D19_FrameWidthFree As Dimension
		Public DV19_FrameWidthValue As Single
		Public D27_FrameHeightFree As Dimension
		''' <summary>
		''' NaN compares False with everything, itself included, so DV27 = DV27 is False after 0/0,
		''' and only Single.IsNaN detects it. Products of two Singles stay Single: 36.5 × 48.25
		''' gives exactly 1761.125, because both factors have short binary fractions.
		''' </summary>
		Public DV27_FrameHeightValue As Single
		''' <summary>
		''' Not every dimension is numeric. DV75, DV78, DV188 and DV272 are Strings that start as
		''' Nothing, so they cannot be used in arithmetic without conversion.
		''' </summary>
		Public D75_SashSplit As Dimension
		''' <summary>
		''' Parsing these strings with Single.TryParse uses the current culture. Under a culture
		''' whose group separator is ".", "36.5" can read as 365, so passing
		''' CultureInfo.InvariantCulture keeps the result independent of the machine.
		''' </summary>
		Public DV75_SashSplitAnswer As String
		Public D78_BottomBevel As Dimension
		Public DV78_BottomBevelAnswer As String
		''' <summary>
		''' The individual panel height is a Single stored apart from DV27. Nothing here keeps the
		''' panel heights consistent with the frame height.
		''' </summary>
		Public D154_IndividualPanelHeightFree As Dimension
		''' <summary>
		''' With three panels each stored as 30 and a frame height of 80, nothing here flags a
		''' mismatch. DV154 and DV27 are read and written separately.
		''' </summary>
		Public DV154_IndividualPanelHeightValue As Single
		Public D188_ModifyWindowStilesandRails As Dimension
		Public DV188_ModifyWindowStilesandRailsAnswer As String
		Public D272_ExtendJambliner As Dimension
		''' <summary>
		''' The extend-jambliner answer is a String kept apart from the jambliner answer and from
		''' the loose-jambliner flag, so either can be set without the other.
		''' </summary>
		Public DV272_ExtendJamblinerAnswer As String
	End Class

End Class
