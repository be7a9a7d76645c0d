/*
 * Computes the price of one glass unit, or its impact add-on, from the unit's shape flags, its
 * answers and rows in three pricing tables. The string strReturn picks the mode: "sPrice" returns
 * the base price and "spdImpact" returns the impact charge, and any other value returns 0.
 * Rectangles take a price key chosen from model, type and a size band and are priced as a
 * quadratic in united inches, then scaled by series, direct-set, Glastra, oversize, minimum-size
 * and loose-part factors. Non-rectangles are priced as a quadratic in width or longest side plus
 * film, glazing bead, wood stop and labor costs. Both results are rounded up before return.
 */
using System;

using WeltaRia;
using WeltaRia.PKLibrary;

namespace WeltaRia.PKLibrary
{
    public partial class TaldaNix_2020 : VSAPKLibrary
    {
        /// <summary>
        /// Pricing and answers are read from topWindow, the outermost parent of oGlassSU, while
        /// shape flags and Performance are read from oGlassSU itself; ocommon is used only for
        /// rough-opening values, the impact lookup and the final GFGRFLR add.
        /// </summary>
        private float ForgentBasePriceByFormula(VSACommon ocommon, Window oGlassSU, string strReturn)
        {
            // Table ids passed to LookupPricingAttr: rectangle formulas and shared factors come
            // from the first, non-rectangle shapes from the second, impact add-ons from the third.
            const string BasePriceTable = "1673";
            const string ShapePriceTable = "1676";
            const string ImpactPriceTable = "1697";
            // Marker returned in place of a zero result, so a missing pricing row shows up as a
            // very large price instead of a free item.
            const float MissingPrice = 999998f;
            // Every lookup in this method passes this same price level.
            int priceLevel = 7;

            // Both result variables start at 0 and stay 0 unless the matching mode's branch sets
            // them, which the zero checks further down depend on.
            float price = 0f;
            float impactPrice = 0f;
            bool impactApplies = false;

            // Climbs ParentWindow until it is null; each parent is cast to Window, so a parent of
            // another type would throw InvalidCastException.
            Window topWindow = oGlassSU;
            while (topWindow.ParentWindow != null)
            {
                topWindow = (Window)topWindow.ParentWindow;
            }

            // Every shape and type flag is evaluated up front, even in the impact mode where most
            // of them are unused; later blocks only combine these booleans.
            bool isCasement = CSSharedFunctions.CC_IsCasement(oGlassSU);
            bool isAwning = CSSharedFunctions.CC_IsAwning(oGlassSU);
            bool isCasementAwningPicture = CSSharedFunctions.CC_IsCasementAwningPicture(oGlassSU);
            bool isCasementAwningDirectSet = CSSharedFunctions.CC_IsForgentCasementAwningDirectSet(oGlassSU);
            bool isDoubleHung = CSSharedFunctions.CC_IsDoubleHung(oGlassSU);
            bool isDoubleHungDirectSet = CSSharedFunctions.CC_IsForgentDoubleHungDirectSet(oGlassSU);
            bool isExteriorDoor = CSSharedFunctions.CC_IsExteriorDoor(oGlassSU);
            bool isForgent = CSSharedFunctions.CC_IsForgent(oGlassSU);
            bool isRectangle = CSSharedFunctions.CC_IsRectangle(oGlassSU);
            bool isGeometric = CSSharedFunctions.CC_IsGeometric(oGlassSU);
            bool isLooseFrame = CSSharedFunctions.CC_IsLooseFrame(oGlassSU);
            bool isLooseSash = CSSharedFunctions.CC_IsLooseSash(oGlassSU);
            bool isLooseGlass = CSSharedFunctions.CC_IsLooseGlass(oGlassSU);
            bool isLooseScreen = CSSharedFunctions.CC_IsLooseScreen(oGlassSU);
            bool isSlidingWindow = CSSharedFunctions.CC_IsForgentSlidingWindow(oGlassSU);
            bool isTripleSlidingWindow = CSSharedFunctions.CC_IsForgentTripleSlidingWindow(oGlassSU);
            bool isDoubleHungStudio = CSSharedFunctions.CC_IsDoubleHungStudio(oGlassSU);
            bool isOversized = CSSharedFunctions.CC_IsOversized(oGlassSU);
            bool isSUAll = CSSharedFunctions.CC_IsSUAll(oGlassSU);
            bool isSUTop = CSSharedFunctions.CC_IsSUTop(oGlassSU);
            bool isSUBottom = CSSharedFunctions.CC_IsSUBottom(oGlassSU);
            bool isSULeft = CSSharedFunctions.CC_IsSULeft(oGlassSU);
            bool isSURight = CSSharedFunctions.CC_IsSURight(oGlassSU);
            bool isSUCenter = CSSharedFunctions.CC_IsSUCenter(oGlassSU);
            bool isSULeftAndRight = CSSharedFunctions.CC_IsSULeftandRight(oGlassSU);
            bool isSlidingDoor = CSSharedFunctions.CC_IsSlidingDoor(oGlassSU);
            bool isSlidingDoorTransom = CSSharedFunctions.CC_IsSlidingDoorTransom(oGlassSU);
            bool isSwingingDoorTransom = CSSharedFunctions.CC_IsSwingingDoorTransom(oGlassSU);
            bool isForgent2_0 = CSSharedFunctions.CC_IsForgent2_0(oGlassSU);
            bool isSegmentWithLegs = CSSharedFunctions.CC_IsSegmentWithLegs(oGlassSU);
            bool isSegmentNoLegs = CSSharedFunctions.CC_IsSegmentNoLegs(oGlassSU);
            bool isQuarterEyebrowLegs = CSSharedFunctions.CC_IsQuarterEyebrowLegs(oGlassSU);
            bool isQuarterEyebrowNoLegs = CSSharedFunctions.CC_IsQuarterEyebrowNoLegs(oGlassSU);
            bool isHalfRoundLegs = CSSharedFunctions.CC_IsHalfRoundLegs(oGlassSU);
            bool isHalfRoundNoLegs = CSSharedFunctions.CC_IsHalfRoundNoLegs(oGlassSU);
            bool isQuarterRoundLegs = CSSharedFunctions.CC_IsQuarterRoundLegs(oGlassSU);
            bool isQuarterRoundNoLegs = CSSharedFunctions.CC_IsQuarterRoundNoLegs(oGlassSU);
            bool isPentoid = CSSharedFunctions.CC_IsPentoid(oGlassSU);
            bool isTrapezoid = CSSharedFunctions.CC_IsTrapezoid(oGlassSU);
            bool isRightTriangle = CSSharedFunctions.CC_IsRightTriangle(oGlassSU);
            bool isIsoscelesTriangle = CSSharedFunctions.CC_IsIsoscelesTriangle(oGlassSU);
            bool isClippedCorner = CSSharedFunctions.CC_IsClippedCorner(oGlassSU);
            bool isDoubleClippedCorner = CSSharedFunctions.CC_IsDoubleClippedCorner(oGlassSU);
            bool isOctagon = CSSharedFunctions.CC_IsOctagon(oGlassSU);
            bool isFullCircleOval = CSSharedFunctions.CC_IsFullCircleOval(oGlassSU);

            // Loose glass returns 0 in both modes before any question is read or any lookup made.
            if (isLooseGlass)
            {
                return 0f;
            }

            // questionError is passed by ref and reset before each call; the text it collects is
            // not read anywhere in this method.
            string questionError = "";
            string performance = CSSharedFunctions.GetQuestionCurrentBackEndValue(oGlassSU, "Performance", "Performance", true, ref questionError);
            questionError = "";
            string model = CSSharedFunctions.GetQuestionCurrentBackEndValue(topWindow, "Unit", "Model", true, ref questionError);
            questionError = "";
            string hinging = CSSharedFunctions.GetQuestionCurrentBackEndValue(topWindow, "Unit", "Hinging", true, ref questionError);
            questionError = "";
            string baseColor = CSSharedFunctions.GetQuestionCurrentBackEndValue(topWindow, "Species-Finish-Color", "Base Color", true, ref questionError);
            questionError = "";
            string exteriorFilmColor = CSSharedFunctions.GetQuestionCurrentBackEndValue(topWindow, "Species-Finish-Color", "Exterior Film Frame Color", true, ref questionError);
            questionError = "";
            string interiorFilmColor = CSSharedFunctions.GetQuestionCurrentBackEndValue(topWindow, "Species-Finish-Color", "Interior Film Frame Color", true, ref questionError);

            // Both models are exact string matches and exclusive, so at most one of the Glastra or
            // Glastra/Wood key families can be picked; any other model leaves priceKey unchanged
            // by those blocks.
            bool isGlastra = model == "Glastra";
            bool isGlastraWood = model == "Glastra/Wood";
            // Only the answer "S" counts as stationary; this flag splits operating casements and
            // awnings from their fixed variants.
            bool isStationary = hinging == "S";

            bool isSplitSash = false;
            // Split sash applies only to double hung units that have a "Sash Split" dimension
            // whose answer starts with Cottage, Reverse or Custom; it is used later only for the
            // minimum-size surcharge.
            if (isDoubleHung && oGlassSU.Dimensions["Sash Split"] != null)
            {
                string sashSplit = oGlassSU.Dimensions["Sash Split"].CurrentAnswer.ToString();
                if (sashSplit.StartsWith("Cottage") || sashSplit.StartsWith("Reverse") || sashSplit.StartsWith("Custom"))
                {
                    isSplitSash = true;
                }
            }

            // The zone string chosen here is matched against five fixed codes in the impact
            // branch; any other value gives no impact charge.
            string impactZone = CSSharedFunctions.CustomString("ReturnForgentImpactPriceZone", (VSACommon)oGlassSU.ParentCommon, oGlassSU);

            float width = oGlassSU.Width;
            float height = oGlassSU.Height;
            // Each side is padded by half an inch before summing; for example width 30 and height
            // 48 give 30.5 + 48.5 = 79 united inches.
            float unitedInches = (float)(width + 0.5 + height + 0.5);
            float paddedWidth = (float)(width + 0.5);
            // Perimeter in feet from the padded sides; 30 by 48 gives 79 * 2 / 12, about 13.17
            // feet. It is scaled by ScrapFactor later and only used for film cost.
            float perimeterFeet = (float)((width + 0.5 + (height + 0.5)) * 2d / 12d);

            // Double hung units no wider than 47.5 and taller than 71.5 up to 78 get the
            // SpecialOversizedDH factor instead of the general Oversized factor; 40 by 75
            // qualifies, 40 by 80 does not.
            bool isSpecialOversizedDH = isDoubleHung & (width <= 47.5 & height > 71.5 & height <= 78f);

            // Radius stop length covers only the padded width; 30 wide gives 30.5 / 12, about 2.54
            // feet.
            float radiusStopFeet = (float)((width + 0.5) / 12d);
            // Straight stop length counts the width once and the height twice; 30 by 48 gives
            // (30.5 + 48.5 + 48.5) / 12 = 10.625 feet.
            float stopLengthFeet = (float)((width + 0.5 + (height + 0.5) + (height + 0.5)) / 12d);
            if (isGeometric)
            {
                // Geometric units use the full padded perimeter instead, so 30 by 48 gives about
                // 13.17 feet.
                stopLengthFeet = (float)((width + 0.5 + (height + 0.5)) * 2d / 12d);
            }

            float shortSide = 0f;
            // Because & binds tighter than |, the last term is (casement or awning) and
            // stationary; units outside this list keep shortSide at 0, which falls into the
            // smallest band if such a unit reaches a short-side key table.
            if (isCasementAwningDirectSet | isDoubleHungDirectSet | isCasementAwningPicture | isDoubleHungStudio | (isCasement | isAwning) & isStationary)
            {
                // The two tests together pick the smaller padded side; on a square unit the first
                // branch wins and the second is false, so 30 by 30 gives 30.5.
                if (width <= height)
                {
                    shortSide = (float)(width + 0.5);
                }
                if (height < width)
                {
                    shortSide = (float)(height + 0.5);
                }
            }

            // longSide is set only for these polygon shapes and only they switch the shape formula
            // to use it; ties go to the width, so 40 by 40 gives 40.5.
            bool isPolygon = isOctagon | isTrapezoid | isRightTriangle | isIsoscelesTriangle | isPentoid | isClippedCorner | isDoubleClippedCorner;
            float longSide = 0f;
            if (isPolygon)
            {
                if (width >= height)
                {
                    longSide = (float)(width + 0.5);
                }
                if (height > width)
                {
                    longSide = (float)(height + 0.5);
                }
            }

            // Rough opening sizes come from custom value routines; their perimeter in feet is used
            // only for the glazing bead cost of non-rectangles.
            float roughWidth = CSSharedFunctions.CustomValue("GetRoughOpeningWidth", ocommon, oGlassSU);
            float roughHeight = CSSharedFunctions.CustomValue("GetRoughOpeningHeight", ocommon, oGlassSU);
            float roughOpeningPerimeterFeet = (roughWidth + roughHeight) * 2f / 12f;

            // Squared united inches feed the quadratic term of the rectangle formula; 79 united
            // inches gives 6241.
            double unitedInchesSquared = Math.Pow(unitedInches, 2d);

            // These three factors are read in every mode, but only the "sPrice" branch uses them.
            float allGlastraFactor = topWindow.LookupPricingAttr("ALLGLSFTR", BasePriceTable, "-", "-", priceLevel);
            float directSetFactor = topWindow.LookupPricingAttr("DSFACTOR", BasePriceTable, "-", "-", priceLevel);
            float forgent2DirectSetFactor = topWindow.LookupPricingAttr("2.0DSFACTOR", BasePriceTable, "-", "-", priceLevel);

            // The whole base price calculation runs only in this mode; in the impact mode price
            // stays 0 here.
            if (strReturn == "sPrice")
            {
                string priceKey = "";
                float seriesFactor = 0f;
                float forgent2Factor = 0f;
                float charge1;
                float charge2;
                float adjustment;

                // The rectangle blocks below are separate ifs, not else-ifs, so when several flags
                // are true the last matching block sets priceKey and seriesFactor and earlier
                // choices are overwritten.
                if (isRectangle)
                {
                    // Operating casements are banded by padded width at 18, 24 and 30 inches; 30.5
                    // already falls in the D band. No block here sets forgent2Factor.
                    if (isCasement & !isStationary)
                    {
                        if (isGlastraWood)
                        {
                            if (paddedWidth <= 18f) priceKey = "CSWDGLSA";
                            else if (paddedWidth <= 24f) priceKey = "CSWDGLSB";
                            else if (paddedWidth <= 30f) priceKey = "CSWDGLSC";
                            else priceKey = "CSWDGLSD";
                        }
                        else if (isGlastra)
                        {
                            if (paddedWidth <= 18f) priceKey = "CSGLSA";
                            else if (paddedWidth <= 24f) priceKey = "CSGLSB";
                            else if (paddedWidth <= 30f) priceKey = "CSGLSC";
                            else priceKey = "CSGLSD";
                        }
                        // The series factor is read even when the model is neither Glastra nor
                        // Glastra/Wood and priceKey was left unchanged.
                        seriesFactor = topWindow.LookupPricingAttr("CSFACTOR", BasePriceTable, "-", "-", priceLevel);
                    }

                    // Double hung keys band the padded width up to 42 inches over seven keys; a
                    // 30-wide unit pads to 30.5 and takes DHALLGLSD.
                    if (isDoubleHung && isGlastra)
                    {
                        if (paddedWidth <= 18f) priceKey = "DHALLGLSA";
                        else if (paddedWidth <= 24f) priceKey = "DHALLGLSB";
                        else if (paddedWidth <= 30f) priceKey = "DHALLGLSC";
                        else if (paddedWidth <= 32f) priceKey = "DHALLGLSD";
                        else if (paddedWidth <= 36f) priceKey = "DHALLGLSE";
                        else if (paddedWidth <= 42f) priceKey = "DHALLGLSF";
                        else priceKey = "DHALLGLSG";
                        // Double hung blocks also load the Forgent 2.0 factor, which replaces the
                        // series factor in the formula when the unit is Forgent 2.0.
                        seriesFactor = topWindow.LookupPricingAttr("DHFACTOR", BasePriceTable, "-", "-", priceLevel);
                        forgent2Factor = topWindow.LookupPricingAttr("2.0DHFACTOR", BasePriceTable, "-", "-", priceLevel);
                    }

                    if (isDoubleHung && isGlastraWood)
                    {
                        if (paddedWidth <= 18f) priceKey = "DHWDGLSA";
                        else if (paddedWidth <= 24f) priceKey = "DHWDGLSB";
                        else if (paddedWidth <= 30f) priceKey = "DHWDGLSC";
                        else if (paddedWidth <= 32f) priceKey = "DHWDGLSD";
                        else if (paddedWidth <= 36f) priceKey = "DHWDGLSE";
                        else if (paddedWidth <= 42f) priceKey = "DHWDGLSF";
                        else priceKey = "DHWDGLSG";
                        seriesFactor = topWindow.LookupPricingAttr("DHFACTOR", BasePriceTable, "-", "-", priceLevel);
                        forgent2Factor = topWindow.LookupPricingAttr("2.0DHFACTOR", BasePriceTable, "-", "-", priceLevel);
                    }

                    // Picture and stationary casement keys band the short side, not the width,
                    // over eight keys from 18 up to 60 inches; a 30 by 48 unit has short side 30.5
                    // and takes the D key.
                    if (isCasementAwningPicture | isCasement & isStationary)
                    {
                        if (isGlastraWood)
                        {
                            if (shortSide <= 18f) priceKey = "CAPWDGLSA";
                            else if (shortSide <= 24f) priceKey = "CAPWDGLSB";
                            else if (shortSide <= 30f) priceKey = "CAPWDGLSC";
                            else if (shortSide <= 36f) priceKey = "CAPWDGLSD";
                            else if (shortSide <= 42f) priceKey = "CAPWDGLSE";
                            else if (shortSide <= 48f) priceKey = "CAPWDGLSF";
                            else if (shortSide <= 60f) priceKey = "CAPWDGLSG";
                            else priceKey = "CAPWDGLSH";
                        }
                        else if (isGlastra)
                        {
                            if (shortSide <= 18f) priceKey = "CAPGLSA";
                            else if (shortSide <= 24f) priceKey = "CAPGLSB";
                            else if (shortSide <= 30f) priceKey = "CAPGLSC";
                            else if (shortSide <= 36f) priceKey = "CAPGLSD";
                            else if (shortSide <= 42f) priceKey = "CAPGLSE";
                            else if (shortSide <= 48f) priceKey = "CAPGLSF";
                            else if (shortSide <= 60f) priceKey = "CAPGLSG";
                            else priceKey = "CAPGLSH";
                        }
                        seriesFactor = topWindow.LookupPricingAttr("CAPFACTOR", BasePriceTable, "-", "-", priceLevel);
                    }

                    // Direct-set casement or awning runs after the picture block, so a unit
                    // flagged as both ends with this key and factor; its bands add a 32-inch step
                    // for nine keys.
                    if (isCasementAwningDirectSet)
                    {
                        if (isGlastraWood)
                        {
                            if (shortSide <= 18f) priceKey = "CSDSWDGLSA";
                            else if (shortSide <= 24f) priceKey = "CSDSWDGLSB";
                            else if (shortSide <= 30f) priceKey = "CSDSWDGLSC";
                            else if (shortSide <= 32f) priceKey = "CSDSWDGLSD";
                            else if (shortSide <= 36f) priceKey = "CSDSWDGLSE";
                            else if (shortSide <= 42f) priceKey = "CSDSWDGLSF";
                            else if (shortSide <= 48f) priceKey = "CSDSWDGLSG";
                            else if (shortSide <= 60f) priceKey = "CSDSWDGLSH";
                            else priceKey = "CSDSWDGLSI";
                        }
                        else if (isGlastra)
                        {
                            if (shortSide <= 18f) priceKey = "CSDSGLSA";
                            else if (shortSide <= 24f) priceKey = "CSDSGLSB";
                            else if (shortSide <= 30f) priceKey = "CSDSGLSC";
                            else if (shortSide <= 32f) priceKey = "CSDSGLSD";
                            else if (shortSide <= 36f) priceKey = "CSDSGLSE";
                            else if (shortSide <= 42f) priceKey = "CSDSGLSF";
                            else if (shortSide <= 48f) priceKey = "CSDSGLSG";
                            else if (shortSide <= 60f) priceKey = "CSDSGLSH";
                            else priceKey = "CSDSGLSI";
                        }
                        // Direct-set units also get directSetFactor after the formula, on top of
                        // this series factor.
                        seriesFactor = topWindow.LookupPricingAttr("CSMDSFACTOR", BasePriceTable, "-", "-", priceLevel);
                    }

                    // Operating awnings band the padded width up to 42 inches over six keys.
                    if (isAwning & !isStationary)
                    {
                        if (isGlastraWood)
                        {
                            if (paddedWidth <= 18f) priceKey = "AWWDGLSA";
                            else if (paddedWidth <= 24f) priceKey = "AWWDGLSB";
                            else if (paddedWidth <= 30f) priceKey = "AWWDGLSC";
                            else if (paddedWidth <= 36f) priceKey = "AWWDGLSD";
                            else if (paddedWidth <= 42f) priceKey = "AWWDGLSE";
                            else priceKey = "AWWDGLSF";
                        }
                        else if (isGlastra)
                        {
                            if (paddedWidth <= 18f) priceKey = "AWGLSA";
                            else if (paddedWidth <= 24f) priceKey = "AWGLSB";
                            else if (paddedWidth <= 30f) priceKey = "AWGLSC";
                            else if (paddedWidth <= 36f) priceKey = "AWGLSD";
                            else if (paddedWidth <= 42f) priceKey = "AWGLSE";
                            else priceKey = "AWGLSF";
                        }
                        seriesFactor = topWindow.LookupPricingAttr("AWNFACTOR", BasePriceTable, "-", "-", priceLevel);
                    }

                    // Stationary awnings band the short side up to 42 inches over six keys.
                    if (isAwning & isStationary)
                    {
                        if (isGlastraWood)
                        {
                            if (shortSide <= 18f) priceKey = "ASTWDGLSA";
                            else if (shortSide <= 24f) priceKey = "ASTWDGLSB";
                            else if (shortSide <= 30f) priceKey = "ASTWDGLSC";
                            else if (shortSide <= 36f) priceKey = "ASTWDGLSD";
                            else if (shortSide <= 42f) priceKey = "ASTWDGLSE";
                            else priceKey = "ASTWDGLSF";
                        }
                        else if (isGlastra)
                        {
                            if (shortSide <= 18f) priceKey = "ASTGLSA";
                            else if (shortSide <= 24f) priceKey = "ASTGLSB";
                            else if (shortSide <= 30f) priceKey = "ASTGLSC";
                            else if (shortSide <= 36f) priceKey = "ASTGLSD";
                            else if (shortSide <= 42f) priceKey = "ASTGLSE";
                            else priceKey = "ASTGLSF";
                        }
                        seriesFactor = topWindow.LookupPricingAttr("ASTFACTOR", BasePriceTable, "-", "-", priceLevel);
                    }

                    // Studio double hung keys band the short side over nine keys and also load a
                    // Forgent 2.0 factor.
                    if (isDoubleHungStudio)
                    {
                        if (isGlastraWood)
                        {
                            if (shortSide <= 18f) priceKey = "DHSTDWDGLSA";
                            else if (shortSide <= 24f) priceKey = "DHSTDWDGLSB";
                            else if (shortSide <= 30f) priceKey = "DHSTDWDGLSC";
                            else if (shortSide <= 32f) priceKey = "DHSTDWDGLSD";
                            else if (shortSide <= 36f) priceKey = "DHSTDWDGLSE";
                            else if (shortSide <= 42f) priceKey = "DHSTDWDGLSF";
                            else if (shortSide <= 48f) priceKey = "DHSTDWDGLSG";
                            else if (shortSide <= 60f) priceKey = "DHSTDWDGLSH";
                            else priceKey = "DHSTDWDGLSI";
                        }
                        else if (isGlastra)
                        {
                            if (shortSide <= 18f) priceKey = "DHSTGLSA";
                            else if (shortSide <= 24f) priceKey = "DHSTGLSB";
                            else if (shortSide <= 30f) priceKey = "DHSTGLSC";
                            else if (shortSide <= 32f) priceKey = "DHSTGLSD";
                            else if (shortSide <= 36f) priceKey = "DHSTGLSE";
                            else if (shortSide <= 42f) priceKey = "DHSTGLSF";
                            else if (shortSide <= 48f) priceKey = "DHSTGLSG";
                            else if (shortSide <= 60f) priceKey = "DHSTGLSH";
                            else priceKey = "DHSTGLSI";
                        }
                        seriesFactor = topWindow.LookupPricingAttr("DHSTDFACTOR", BasePriceTable, "-", "-", priceLevel);
                        forgent2Factor = topWindow.LookupPricingAttr("2.0DHSTDFACTOR", BasePriceTable, "-", "-", priceLevel);
                    }

                    // Direct-set double hung reads the same DHSTDFACTOR and 2.0DHSTDFACTOR names
                    // as the studio block, and later gets forgent2DirectSetFactor.
                    if (isDoubleHungDirectSet)
                    {
                        if (isGlastraWood)
                        {
                            if (shortSide <= 18f) priceKey = "DHDSWDGLSA";
                            else if (shortSide <= 24f) priceKey = "DHDSWDGLSB";
                            else if (shortSide <= 30f) priceKey = "DHDSWDGLSC";
                            else if (shortSide <= 32f) priceKey = "DHDSWDGLSD";
                            else if (shortSide <= 36f) priceKey = "DHDSWDGLSE";
                            else if (shortSide <= 42f) priceKey = "DHDSWDGLSF";
                            else if (shortSide <= 48f) priceKey = "DHDSWDGLSG";
                            else if (shortSide <= 60f) priceKey = "DHDSWDGLSH";
                            else priceKey = "DHDSWDGLSI";
                        }
                        else if (isGlastra)
                        {
                            if (shortSide <= 18f) priceKey = "DHDSGLSA";
                            else if (shortSide <= 24f) priceKey = "DHDSGLSB";
                            else if (shortSide <= 30f) priceKey = "DHDSGLSC";
                            else if (shortSide <= 32f) priceKey = "DHDSGLSD";
                            else if (shortSide <= 36f) priceKey = "DHDSGLSE";
                            else if (shortSide <= 42f) priceKey = "DHDSGLSF";
                            else if (shortSide <= 48f) priceKey = "DHDSGLSG";
                            else if (shortSide <= 60f) priceKey = "DHDSGLSH";
                            else priceKey = "DHDSGLSI";
                        }
                        seriesFactor = topWindow.LookupPricingAttr("DHSTDFACTOR", BasePriceTable, "-", "-", priceLevel);
                        forgent2Factor = topWindow.LookupPricingAttr("2.0DHSTDFACTOR", BasePriceTable, "-", "-", priceLevel);
                    }

                    // Sliding windows band the padded width from 36 to 60 inches over six keys;
                    // all four sliding blocks read the same SLFACTOR and 2.0SLFACTOR.
                    if (isSlidingWindow && isGlastra)
                    {
                        if (paddedWidth <= 36f) priceKey = "SLALGLSA";
                        else if (paddedWidth <= 42f) priceKey = "SLALGLSB";
                        else if (paddedWidth <= 48f) priceKey = "SLALGLSC";
                        else if (paddedWidth <= 54f) priceKey = "SLALGLSD";
                        else if (paddedWidth <= 60f) priceKey = "SLALGLSE";
                        else priceKey = "SLALGLSF";
                        seriesFactor = topWindow.LookupPricingAttr("SLFACTOR", BasePriceTable, "-", "-", priceLevel);
                        forgent2Factor = topWindow.LookupPricingAttr("2.0SLFACTOR", BasePriceTable, "-", "-", priceLevel);
                    }

                    if (isSlidingWindow && isGlastraWood)
                    {
                        if (paddedWidth <= 36f) priceKey = "SLWDGLSA";
                        else if (paddedWidth <= 42f) priceKey = "SLWDGLSB";
                        else if (paddedWidth <= 48f) priceKey = "SLWDGLSC";
                        else if (paddedWidth <= 54f) priceKey = "SLWDGLSD";
                        else if (paddedWidth <= 60f) priceKey = "SLWDGLSE";
                        else priceKey = "SLWDGLSF";
                        seriesFactor = topWindow.LookupPricingAttr("SLFACTOR", BasePriceTable, "-", "-", priceLevel);
                        forgent2Factor = topWindow.LookupPricingAttr("2.0SLFACTOR", BasePriceTable, "-", "-", priceLevel);
                    }

                    // Triple sliders band the padded width at 72, 84 and 96 inches over four keys.
                    if (isTripleSlidingWindow && isGlastra)
                    {
                        if (paddedWidth <= 72f) priceKey = "TSLALGLSA";
                        else if (paddedWidth <= 84f) priceKey = "TSLALGLSB";
                        else if (paddedWidth <= 96f) priceKey = "TSLALGLSC";
                        else priceKey = "TSLALGLSD";
                        seriesFactor = topWindow.LookupPricingAttr("SLFACTOR", BasePriceTable, "-", "-", priceLevel);
                        forgent2Factor = topWindow.LookupPricingAttr("2.0SLFACTOR", BasePriceTable, "-", "-", priceLevel);
                    }

                    if (isTripleSlidingWindow && isGlastraWood)
                    {
                        if (paddedWidth <= 72f) priceKey = "TSLWDGLSA";
                        else if (paddedWidth <= 84f) priceKey = "TSLWDGLSB";
                        else if (paddedWidth <= 96f) priceKey = "TSLWDGLSC";
                        else priceKey = "TSLWDGLSD";
                        seriesFactor = topWindow.LookupPricingAttr("SLFACTOR", BasePriceTable, "-", "-", priceLevel);
                        forgent2Factor = topWindow.LookupPricingAttr("2.0SLFACTOR", BasePriceTable, "-", "-", priceLevel);
                    }

                    // The three formula terms are read from the same priceKey row in different
                    // columns; all three use whatever key the last matching block left.
                    charge1 = topWindow.LookupPricingAttr(priceKey, BasePriceTable, "UIcharge1", "-", priceLevel);
                    charge2 = topWindow.LookupPricingAttr(priceKey, BasePriceTable, "UIcharge2", "-", priceLevel);
                    adjustment = topWindow.LookupPricingAttr(priceKey, BasePriceTable, "Adjustment", "-", priceLevel);

                    // The formula is charge1 times squared united inches plus charge2 times united
                    // inches plus adjustment, times a factor; with 79 united inches and charges a,
                    // b, c it is (6241a + 79b + c) times the factor. A Forgent 2.0 unit whose
                    // block loaded no Forgent 2.0 factor multiplies by 0 here, and the later zero
                    // check then turns the result into the marker.
                    if (isForgent2_0)
                    {
                        price = (float)((charge1 * unitedInchesSquared + charge2 * unitedInches + adjustment) * forgent2Factor);
                    }
                    else
                    {
                        price = (float)((charge1 * unitedInchesSquared + charge2 * unitedInches + adjustment) * seriesFactor);
                    }

                    // The else means a double hung direct set takes only its own factor even if
                    // the casement direct-set flag is also true.
                    if (isDoubleHungDirectSet)
                    {
                        price *= forgent2DirectSetFactor;
                    }
                    else if (isCasementAwningDirectSet)
                    {
                        price *= directSetFactor;
                    }

                    // The all-Glastra factor applies only to Glastra units that are not double
                    // hung or sliding of either kind.
                    if (!(isDoubleHung | isSlidingWindow | isTripleSlidingWindow) && isGlastra)
                    {
                        price *= allGlastraFactor;
                    }

                    // The special oversized double hung factor replaces the general oversize
                    // factor; triple sliders never take the general one and instead get a flat add
                    // below.
                    if (isSpecialOversizedDH)
                    {
                        price *= topWindow.LookupPricingAttr("SpecialOversizedDH", BasePriceTable, "-", "-", priceLevel);
                    }
                    else if (isOversized & !isTripleSlidingWindow)
                    {
                        price *= topWindow.LookupPricingAttr("Oversized", BasePriceTable, "-", "-", priceLevel);
                    }

                    // A flat add, not a factor, for triple sliders over 108 inches wide or 60
                    // inches high; it uses the unpadded sizes.
                    if (isTripleSlidingWindow && (width > 108f | height > 60f))
                    {
                        price += topWindow.LookupPricingAttr("OversizedTSL", BasePriceTable, "-", "-", priceLevel);
                    }

                    // Minimum-size tests use the unpadded width and height and differ by type; any
                    // number of matches sets one flag, so the surcharge is applied at most once.
                    bool isMinimumSize = false;
                    if (isCasement & !isStationary && width <= 23f && height <= 23f)
                    {
                        isMinimumSize = true;
                    }
                    if (isDoubleHung && width <= 23f && height <= 35f)
                    {
                        isMinimumSize = true;
                    }
                    if (isSplitSash && width <= 23f && height <= 49f)
                    {
                        isMinimumSize = true;
                    }
                    // Because | binds tighter than &&, this reads as (picture or stationary
                    // casement) and width up to 23 and height up to 23.
                    if (isCasementAwningPicture | isCasement & isStationary && width <= 23f && height <= 23f)
                    {
                        isMinimumSize = true;
                    }
                    if (isCasementAwningDirectSet && width <= 18f && height <= 18f)
                    {
                        isMinimumSize = true;
                    }
                    if (isAwning & !isStationary && width <= 23f && height <= 23f)
                    {
                        isMinimumSize = true;
                    }
                    if (isAwning & isStationary && width <= 23f && height <= 23f)
                    {
                        isMinimumSize = true;
                    }
                    if (isDoubleHungStudio && width <= 23f && height <= 25f)
                    {
                        isMinimumSize = true;
                    }
                    if (isDoubleHungDirectSet && width <= 18f && height <= 18f)
                    {
                        isMinimumSize = true;
                    }
                    if (isSlidingWindow && width <= 36f && height <= 23f)
                    {
                        isMinimumSize = true;
                    }
                    // The add is a fraction of the current price; with MINSIZEADDR 0.1 a price of
                    // 500 becomes 550.
                    if (isMinimumSize)
                    {
                        price += price * topWindow.LookupPricingAttr("MINSIZEADDR", BasePriceTable, "-", "-", priceLevel);
                    }
                }

                // Non-rectangles are priced from the shape table; the flags below run as separate
                // ifs in order, so if several shapes match, the later one (FCO last) sets the key.
                // Units that are not direct set keep priceKey as "".
                if (!isRectangle)
                {
                    if (isDoubleHungDirectSet | isCasementAwningDirectSet)
                    {
                        if (isSegmentNoLegs) priceKey = "SegNoLeg";
                        if (isSegmentWithLegs) priceKey = "SegLeg";
                        if (isQuarterEyebrowLegs) priceKey = "QtrSegLeg";
                        if (isQuarterEyebrowNoLegs) priceKey = "QtrSegNoLeg";
                        if (isHalfRoundNoLegs) priceKey = "HCNoLeg";
                        if (isHalfRoundLegs) priceKey = "HCLeg";
                        if (isQuarterRoundLegs) priceKey = "QCLeg";
                        if (isQuarterRoundNoLegs) priceKey = "QCNoLeg";
                        if (isPentoid) priceKey = "Pent";
                        if (isTrapezoid) priceKey = "Trap";
                        if (isRightTriangle) priceKey = "RTri";
                        if (isIsoscelesTriangle) priceKey = "ITri";
                        if (isClippedCorner) priceKey = "CC";
                        if (isDoubleClippedCorner) priceKey = "DCC";
                        if (isOctagon) priceKey = "Oct";
                        if (isFullCircleOval) priceKey = "FCO";
                    }

                    // Color flags are exact matches; hasMatchingFilm needs the same Midnight or
                    // Bronze film on both sides and, since & binds tighter than |, reads as (both
                    // Midnight) or (both Bronze).
                    bool isCloud = baseColor == "Cloud";
                    bool isSahara = baseColor == "Sahara";
                    bool hasExteriorFilm = exteriorFilmColor == "Bronze" | exteriorFilmColor == "Midnight";
                    bool hasMatchingFilm = exteriorFilmColor == "Midnight" & interiorFilmColor == "Midnight" | exteriorFilmColor == "Bronze" & interiorFilmColor == "Bronze";

                    // Film cost is a per-foot rate picked by later ifs overriding earlier ones:
                    // base color alone, then exterior film, then for Sahara matching film. A Cloud
                    // unit with matching film keeps the exterior film rate, because matching film
                    // also makes hasExteriorFilm true.
                    float filmCost = 0f;
                    if (isCasementAwningDirectSet)
                    {
                        if (isCloud)
                        {
                            filmCost = topWindow.LookupPricingAttr("CsmtWhtGlastra", ShapePriceTable, "-", "-", priceLevel);
                        }
                        if (isSahara)
                        {
                            filmCost = topWindow.LookupPricingAttr("CsmtSndGlastra", ShapePriceTable, "-", "-", priceLevel);
                        }
                        if (isCloud & hasExteriorFilm)
                        {
                            filmCost = topWindow.LookupPricingAttr("CsmtWhtExtFilm", ShapePriceTable, "-", "-", priceLevel);
                        }
                        if (isSahara & hasExteriorFilm)
                        {
                            filmCost = topWindow.LookupPricingAttr("CsmtSndExtFilm", ShapePriceTable, "-", "-", priceLevel);
                        }
                        if (isSahara & hasMatchingFilm)
                        {
                            filmCost = topWindow.LookupPricingAttr("CsmtSndExtIntFilm", ShapePriceTable, "-", "-", priceLevel);
                        }
                    }
                    // Double hung direct set follows the same override order with its own key
                    // names; a unit flagged as both direct-set kinds ends with the double hung
                    // rate.
                    if (isDoubleHungDirectSet)
                    {
                        if (isCloud)
                        {
                            filmCost = topWindow.LookupPricingAttr("DHWhtGlastra", ShapePriceTable, "-", "-", priceLevel);
                        }
                        if (isSahara)
                        {
                            filmCost = topWindow.LookupPricingAttr("DHSndGlastra", ShapePriceTable, "-", "-", priceLevel);
                        }
                        if (isCloud & hasExteriorFilm)
                        {
                            filmCost = topWindow.LookupPricingAttr("DHWhtExtFilm", ShapePriceTable, "-", "-", priceLevel);
                        }
                        if (isSahara & hasExteriorFilm)
                        {
                            filmCost = topWindow.LookupPricingAttr("DHSndExtFilm", ShapePriceTable, "-", "-", priceLevel);
                        }
                        if (isSahara & hasMatchingFilm)
                        {
                            filmCost = topWindow.LookupPricingAttr("DHSndExtIntFilm", ShapePriceTable, "-", "-", priceLevel);
                        }
                    }

                    // perimeterFeet is scaled in place and is used only for the film cost after
                    // this; a zero rate gives a zero film cost.
                    perimeterFeet *= topWindow.LookupPricingAttr("ScrapFactor", ShapePriceTable, "-", "-", priceLevel);
                    filmCost = perimeterFeet * filmCost;

                    float glazingBeadCost = 0f;
                    // Glazing bead is charged only for Glastra units, by rough-opening perimeter
                    // times ScrapFactor times a per-foot rate; the Sahara film check runs last, so
                    // a Sahara unit with Midnight or Bronze interior film uses GlzBdFilm instead
                    // of GlzBdSand.
                    if (isGlastra && isCloud)
                    {
                        glazingBeadCost = roughOpeningPerimeterFeet * topWindow.LookupPricingAttr("ScrapFactor", ShapePriceTable, "-", "-", priceLevel) * topWindow.LookupPricingAttr("GlzBdWhite", ShapePriceTable, "-", "-", priceLevel);
                    }
                    if (isGlastra && isSahara)
                    {
                        glazingBeadCost = roughOpeningPerimeterFeet * topWindow.LookupPricingAttr("ScrapFactor", ShapePriceTable, "-", "-", priceLevel) * topWindow.LookupPricingAttr("GlzBdSand", ShapePriceTable, "-", "-", priceLevel);
                    }
                    if (isGlastra && isSahara & (interiorFilmColor == "Midnight" | interiorFilmColor == "Bronze"))
                    {
                        glazingBeadCost = roughOpeningPerimeterFeet * topWindow.LookupPricingAttr("ScrapFactor", ShapePriceTable, "-", "-", priceLevel) * topWindow.LookupPricingAttr("GlzBdFilm", ShapePriceTable, "-", "-", priceLevel);
                    }

                    float radiusStopCost = 0f;
                    float straightStopCost = 0f;
                    // Wood stops are charged only for Glastra/Wood: the straight stop always, the
                    // radius stop only for curved shapes, each as length in feet times ScrapFactor
                    // times a per-foot rate.
                    if (isGlastraWood)
                    {
                        if (isSegmentWithLegs | isSegmentNoLegs | isQuarterEyebrowLegs | isQuarterEyebrowNoLegs | isHalfRoundLegs | isHalfRoundNoLegs | isQuarterRoundLegs | isQuarterRoundNoLegs | isFullCircleOval)
                        {
                            radiusStopCost = radiusStopFeet * topWindow.LookupPricingAttr("ScrapFactor", ShapePriceTable, "-", "-", priceLevel) * topWindow.LookupPricingAttr("RadWoodStop", ShapePriceTable, "-", "-", priceLevel);
                        }
                        straightStopCost = stopLengthFeet * topWindow.LookupPricingAttr("ScrapFactor", ShapePriceTable, "-", "-", priceLevel) * topWindow.LookupPricingAttr("StrgtWoodStop", ShapePriceTable, "-", "-", priceLevel);
                    }

                    // Labor is a flat amount per unit; the two model flags are exclusive, so at
                    // most one of these lookups is used.
                    float laborCost = 0f;
                    if (isGlastraWood)
                    {
                        laborCost = topWindow.LookupPricingAttr("LaborWoodGlastra", ShapePriceTable, "-", "-", priceLevel);
                    }
                    if (isGlastra)
                    {
                        laborCost = topWindow.LookupPricingAttr("LaborAllGlastra", ShapePriceTable, "-", "-", priceLevel);
                    }

                    charge1 = topWindow.LookupPricingAttr(priceKey, ShapePriceTable, "UIcharge1", "-", priceLevel);
                    charge2 = topWindow.LookupPricingAttr(priceKey, ShapePriceTable, "UIcharge2", "-", priceLevel);
                    adjustment = topWindow.LookupPricingAttr(priceKey, ShapePriceTable, "Adjustment", "-", priceLevel);

                    // Shape prices are a quadratic in the padded width; for a 30-wide unit that is
                    // charge1 * 930.25 + charge2 * 30.5 + adjustment. Polygons redo it with the
                    // padded long side.
                    price = charge1 * (paddedWidth * paddedWidth) + charge2 * paddedWidth + adjustment;
                    if (isPolygon)
                    {
                        price = charge1 * (longSide * longSide) + charge2 * longSide + adjustment;
                    }
                    // The extra costs are added after the quadratic, so they are not scaled by it
                    // but are scaled by the loose frame or sash factors that follow.
                    price = price + filmCost + glazingBeadCost + straightStopCost + radiusStopCost + laborCost;
                }

                // Loose frame and loose sash factors apply to both rectangle and shape prices,
                // after every other factor and add.
                if (isLooseFrame)
                {
                    price *= topWindow.LookupPricingAttr("FrameOnly", BasePriceTable, "-", "-", priceLevel);
                }
                // These are separate ifs, so a unit matching more than one block, such as a
                // casement also flagged as picture, is multiplied by each matching factor in turn.
                if (isLooseSash)
                {
                    if (isCasement | isAwning)
                    {
                        price *= topWindow.LookupPricingAttr("SashOnly", BasePriceTable, "-", "-", priceLevel);
                    }
                    // Double hung sash-only uses the DHSingle column for a top or bottom sash
                    // alone and the DH column for both.
                    if (isDoubleHung & (isSUTop | isSUBottom))
                    {
                        price *= topWindow.LookupPricingAttr("SashOnly", BasePriceTable, "DHSingle", "-", priceLevel);
                    }
                    if (isDoubleHung & isSUAll)
                    {
                        price *= topWindow.LookupPricingAttr("SashOnly", BasePriceTable, "DH", "-", priceLevel);
                    }
                    if ((isSlidingWindow | isTripleSlidingWindow) & (isSULeft | isSURight | isSUCenter))
                    {
                        price *= topWindow.LookupPricingAttr("SashOnly", BasePriceTable, "SLSingle", "-", priceLevel);
                    }
                    if ((isSlidingWindow | isTripleSlidingWindow) & (isSUAll | isSULeftAndRight))
                    {
                        price *= topWindow.LookupPricingAttr("SashOnly", BasePriceTable, "SL", "-", priceLevel);
                    }
                    // Picture and studio units read the SS column.
                    if (isCasementAwningPicture | isDoubleHungStudio)
                    {
                        price *= topWindow.LookupPricingAttr("SashOnly", BasePriceTable, "SS", "-", priceLevel);
                    }
                }
            }

            // A zero price becomes the marker here; in the impact mode price is always 0 at this
            // point, so it is also set there but never returned.
            if (price == 0f)
            {
                price = MissingPrice;
            }

            if (strReturn == "spdImpact")
            {
                // Loose frames, sashes and screens get no impact charge and return 0 before the
                // lookup.
                if (isLooseFrame | isLooseSash | isLooseScreen)
                {
                    return 0f;
                }

                // Only these four exact Performance answers qualify, and door and door transom
                // types are excluded even when they match.
                bool isImpactPerformance = performance == "Impact Missile D - Zone 4" | performance == "Impact Missile D - Zone 4 - Not Rated" | performance == "Impact Missile D - Zone 3" | performance == "Impact Missile D - Zone 3 - Not Rated";
                if (isImpactPerformance & !(isSlidingDoor | isSlidingDoorTransom | isExteriorDoor | isSwingingDoorTransom))
                {
                    // Rectangles read the "-" column of the impact table and every other shape
                    // reads the "Shape" column.
                    string shapeColumn = isRectangle ? "-" : "Shape";
                    if (impactZone == "FORGENT-IP10")
                    {
                        impactPrice = ocommon.LookupPricingAttr("ImpactAdd10", ImpactPriceTable, shapeColumn, "-", priceLevel);
                    }
                    if (impactZone == "FORGENT-IP15")
                    {
                        impactPrice = ocommon.LookupPricingAttr("ImpactAdd15", ImpactPriceTable, shapeColumn, "-", priceLevel);
                    }
                    if (impactZone == "FORGENT-IP20")
                    {
                        impactPrice = ocommon.LookupPricingAttr("ImpactAdd20", ImpactPriceTable, shapeColumn, "-", priceLevel);
                    }
                    if (impactZone == "FORGENT-IP25")
                    {
                        impactPrice = ocommon.LookupPricingAttr("ImpactAdd25", ImpactPriceTable, shapeColumn, "-", priceLevel);
                    }
                    if (impactZone == "FORGENT-IP30")
                    {
                        impactPrice = ocommon.LookupPricingAttr("ImpactAdd30", ImpactPriceTable, shapeColumn, "-", priceLevel);
                    }
                    // impactApplies is true only for the five known zone codes, so an unknown zone
                    // leaves it false and the impact result 0, while a known zone whose lookup
                    // gives 0 is turned into the marker below.
                    impactApplies = impactZone == "FORGENT-IP10" | impactZone == "FORGENT-IP15" | impactZone == "FORGENT-IP20" | impactZone == "FORGENT-IP25" | impactZone == "FORGENT-IP30";
                }
            }

            // When an impact charge applies but its lookup gives no price, the marker is set here.
            // On "sPrice" calls impactPrice is not returned.
            if (impactPrice == 0f && impactApplies)
            {
                impactPrice = MissingPrice;
            }

            // This add comes after the zero check and after the loose-part factors, so it is never
            // scaled by them and is added on top of the marker when the price was missing.
            bool isForgentCasementFamily = isForgent && (isCasement | isAwning | isCasementAwningPicture);
            if ((isForgentCasementFamily | isCasementAwningDirectSet | isForgent2_0) && isGlastra)
            {
                price += ocommon.LookupPricingAttr("GFGRFLR", BasePriceTable, "-", "-", priceLevel);
            }

            // Both values are rounded with step 1 in the Up direction right before return,
            // including the marker.
            price = SharedLibrary.MathHelpers.Round(price, 1f, TormeVex.GeneralMath.RoundDirection.Up);
            impactPrice = SharedLibrary.MathHelpers.Round(impactPrice, 1f, TormeVex.GeneralMath.RoundDirection.Up);

            // The mode string is compared again here; only the exact values "sPrice" and
            // "spdImpact" return a computed value.
            if (strReturn == "sPrice")
            {
                return price;
            }
            if (strReturn == "spdImpact")
            {
                return impactPrice;
            }
            // Any other mode string returns 0 after the shared work above has run.
            return 0f;
        }
    }
}
