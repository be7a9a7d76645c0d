/*
 * Computes the base price of one unit of the vinyl 4500 series from its configuration answers, its
 * size and pricing lookups on the window. It first reads question answers and configuration flags.
 * From these it derives a glass code, a construction type and a rating, which are passed to the
 * square-foot table lookup, and multiplies the resulting rate by the rounded square footage.
 * Sliding doors answered as Commercial Performance are then repriced from table 1684, and FSC or
 * Teutonic Series sliding doors that are not Commercial Performance are repriced from table 1685
 * by impact price zone, each as an edge charge plus an area charge with optional oversize and
 * loose-part factors. Loose tilt-slide sashes are finally divided by the number of panels wide.
 */
using System;
using System.Linq;
using WeltaRia.PKLibrary;
using WeltaRia.PKLibrary.ClassLibrary;
using WeltaRia.DataAccessInterface;
using WeltaRia.WindowClassLibrary;
using WeltaRia.Interface;
using WeltaRia.CommonLibrary;
using Microsoft.VisualBasic;
using Microsoft.VisualBasic.CompilerServices;

namespace WeltaRia.PKLibrary
{
    public partial class TaldaNix_2020: VSAPKLibrary
    {
        /// <summary>
        /// Returns the price as a float. The unit's own dimensions, questions and pricing
        /// attributes are read from oWindow, while the top-most ancestor window is used only for
        /// the price zone and custom size lookups, and oCommon is passed only to the price zone
        /// lookup. A unit that is not a complete non-sliding unit, a loose frame or a loose sash,
        /// and that enters no door block below, keeps a unit rate of 0 and returns 0.
        /// </summary>
        private float Vinyl4500SeriesBasePrice(VSACommon oCommon, Window oWindow)
        {
            // Each flag is filled once from a CSSharedFunctions check on oWindow and is not
            // reassigned afterwards.
            bool lb_Is4500Fixed, lb_IsForgent, lb_IsSlidingDoor,
                    lb_IsExteriorDoor, lb_IsFSCSlidingDoor, lb_IsFSCSlidingDoorTransom,
                    lb_IsRadius, lb_IsGeometric, lb_IsTwoWide, lb_IsThreeWide, lb_IsFourWide,
                    lb_IsCompleteUnit, lb_IsLooseFrame, lb_IsLooseSashes, lb_IsSlidingDoorTransom,
                    lb_IsSUAll, lb_IsSULeft, lb_IsSURight, lb_IsSUCenter, lb_IsSULeftCenter, lb_IsSURightCenter,
                    lb_IsTiltSlide, lb_IsOversized;

            // Root of the ParentWindow chain, reached by the loop below.
            Window oTopWindow;
            string ls_ICText, ls_IPRatingText;
            object len_Width, len_Height;
            float lf_BasePrice = 0;
            float lf_UnitPrice = 0, lf_Forgent_SquarePrice = 0;
            float lf_PBasePrice = 0, lf_SBasePrice = 0, lf_SWBasePrice = 0, lf_SHBasePrice = 0;
            float lf_SizePerimeter, lf_SizeSqFt, lf_Oversized;
            float lf_Forgent_UIPrice, lf_Forgent_SqftPrice, lf_Forgent_Oversized;
            float lf_NumWide;
            object ls_IC, ls_IPRating, ls_ConstrType, lo_FixedPrice;
            string ls_ForgentImpactPriceZone, ls_SeriesName;
            string ls_LFrame, ls_LSash;
            string ls_Error;
            // Every LookupPricingAttr call takes this as its last argument after Math.Round to an
            // int, so 7 is passed as 7; it is set to 7 again before any use.
            System.Single nMinYear = 7;

            // Climbs ParentWindow links until a window without a parent is found, so a window with
            // no parent is its own top window.
            oTopWindow = oWindow;
            while (oTopWindow.ParentWindow != null)
                oTopWindow = (Window)oTopWindow.ParentWindow;

            nMinYear = 7;

            ls_Error = "";
            // ls_Error is cleared before each question read because the helper writes into it by
            // reference; the returned strings are later tested with exact comparisons or Contains.
            string IPRatingWindowType = CSSharedFunctions.GetQuestionCurrentBackEndValue((AWindow)oWindow, "Performance", "Performance", true, ref ls_Error);
            ls_Error = "";
            string glassType = CSSharedFunctions.GetQuestionCurrentBackEndValue((AWindow)oWindow, "Glass", "Glass", true, ref ls_Error);
            ls_Error = "";
            string hungOrSash = CSSharedFunctions.GetQuestionCurrentBackEndValue((AWindow)oWindow, "Unit", "Model", true, ref ls_Error);
            ls_Error = "";
            string ptacOpening = CSSharedFunctions.GetQuestionCurrentBackEndValue((AWindow)oWindow, "PTAC", "PTAC Louver", true, ref ls_Error);
            ls_Error = "";
            string doorHinge = CSSharedFunctions.GetQuestionCurrentBackEndValue((AWindow)oWindow, "Unit", "Hinging", true, ref ls_Error);

            // What is the price zone?

            ls_ForgentImpactPriceZone = CSSharedFunctions.CustomString("ReturnForgentImpactPriceZone", oCommon, oTopWindow);

            // Compared exactly with Teutonic Series when choosing the Forgent door block.
            ls_SeriesName = oWindow.SeriesName;

            // Several flags can be true at once, so the order of the if/else chains below decides
            // which one shapes the price.
            lb_Is4500Fixed = CSSharedFunctions.CC_Is4500Fixed(oWindow);
            lb_IsForgent = CSSharedFunctions.CC_IsForgent(oWindow);
            lb_IsSlidingDoor = CSSharedFunctions.CC_IsSlidingDoor(oWindow);
            lb_IsSlidingDoorTransom = CSSharedFunctions.CC_IsSlidingDoorTransom(oWindow);
            lb_IsExteriorDoor = CSSharedFunctions.CC_IsExteriorDoor(oWindow);
            lb_IsTiltSlide = CSSharedFunctions.CC_IsTiltSlideDoor(oWindow);
            lb_IsFSCSlidingDoor = CSSharedFunctions.CC_IsFSCSlidingDoor(oWindow);
            lb_IsFSCSlidingDoorTransom = CSSharedFunctions.CC_IsFSCSlidingDoorTransom(oWindow);
            lb_IsRadius = CSSharedFunctions.CC_IsRadiusHead(oWindow);
            lb_IsGeometric = CSSharedFunctions.CC_IsGeometric(oWindow);
            lb_IsTwoWide = CSSharedFunctions.CC_IsTwoWide(oWindow);
            lb_IsThreeWide = CSSharedFunctions.CC_IsThreeWide(oWindow);
            lb_IsFourWide = CSSharedFunctions.CC_IsFourWide(oWindow);
            lb_IsCompleteUnit = CSSharedFunctions.CC_IsCompleteUnit(oWindow);
            lb_IsLooseFrame = CSSharedFunctions.CC_IsLooseFrame(oWindow);
            lb_IsLooseSashes = CSSharedFunctions.CC_IsLooseSash(oWindow);
            lb_IsSUAll = CSSharedFunctions.CC_IsSUAll(oWindow);
            lb_IsSULeft = CSSharedFunctions.CC_IsSULeft(oWindow);
            lb_IsSURight = CSSharedFunctions.CC_IsSURight(oWindow);
            lb_IsSUCenter = CSSharedFunctions.CC_IsSUCenter(oWindow);
            lb_IsSULeftCenter = CSSharedFunctions.CC_IsSULeftCenter(oWindow);
            lb_IsSURightCenter = CSSharedFunctions.CC_IsSURightCenter(oWindow);
            lb_IsOversized = CSSharedFunctions.CC_IsOversized(oWindow);

            // Starting values for the lookup arguments: the rating stays - unless the performance
            // answer names impact, hurricane zone or blast, while the glass code and construction
            // type are always replaced by the chains below.
            ls_IPRating = "-";
            ls_IC = " ";
            ls_ConstrType = " ";

            // The panel count stays 0 when there is no parent windowset or no Number of Panels
            // Wide question, and with 0 none of the per-panel door branches run.
            lf_NumWide = 0;

            if (oWindow.ParentWindowset != null && oWindow.ParentWindowset.LayoutQuestions["Number of Panels Wide"] != null)
                lf_NumWide = oWindow.ParentWindowset.LayoutQuestions["Number of Panels Wide"].CurrentFloatValue;

            // width and height for PT test sizes
            ls_LSash = "";
            if (oWindow.Dimensions["Call Width"] != null && oWindow.Dimensions["Call Width"].CurrentAnswer != null)
                ls_LSash = oWindow.Dimensions["Call Width"].CurrentAnswer.DisplayName;

            ls_LFrame = "";
            if (oWindow.Dimensions["Call Height"] != null && oWindow.Dimensions["Call Height"].CurrentAnswer != null)
                ls_LFrame = (string)oWindow.Dimensions["Call Height"].CurrentAnswer.DisplayName;


            lf_SizeSqFt = 0;
            // Area in square feet from square inches, rounded to hundredths; for example 36 by 48
            // gives 1728 / 144 = 12.00.
            lf_SizeSqFt = oWindow.Width * oWindow.Height / 144;
            lf_SizeSqFt = (float)SharedLibrary.MathHelpers.Round((double)lf_SizeSqFt, 0.01, TormeVex.GeneralMath.RoundDirection.Auto);
            lf_SizePerimeter = 0;
            // Not a full perimeter: width plus height with half an inch added to each, so a 36 by
            // 48 unit gives 85. The door blocks multiply it by the UIList rate.
            lf_SizePerimeter = (float)(oWindow.Width + 0.5 + oWindow.Height + 0.5);

            lf_SWBasePrice = 0;
            lf_SHBasePrice = 0;

            if ((lb_IsFSCSlidingDoor | lb_IsFSCSlidingDoorTransom) &
                Operators.CompareString(hungOrSash, "Complementary Forgent - Glastra", false) == 0)
            {
                // set the dimensions of the Forgent unit at its 4-9/16" opening
                lf_SWBasePrice = (float)(oWindow.Width + 0.5);
                lf_SHBasePrice = (float)(oWindow.Height + 0.5);
            }

            lf_Forgent_SquarePrice = 0;
            // Area with half an inch added each way, in square feet and unrounded, used with the
            // SqftList rates; 35.5 by 95.5 gives 36 * 96 / 144 = 24.
            lf_Forgent_SquarePrice = (float)(((oWindow.Width + 0.5) * (oWindow.Height + 0.5)) / 144);

            len_Width = CSSharedFunctions.CustomValue("GetNextLargestBSWidth", (VSACommon)null, oTopWindow);
            len_Height = CSSharedFunctions.CustomValue("GetNextLargestBSHeight", (VSACommon)null, oTopWindow);

            // Determine Base Price

            if (Operators.CompareString(glassType, "Insulated", false) == 0 |
                Operators.CompareString(glassType, "Single Glazed", false) == 0 |
                    lb_IsLooseFrame)
                ls_IC = "INS";
            else
                ls_IC = "HK";

            // Runs after the INS/HK choice, where INS comes from an exact Insulated or Single
            // Glazed answer or any loose frame. Any glass answer containing No Glass, or a PTAC
            // louver answer containing With, then overrides that choice with NO.
            if (glassType.Contains("No Glass"))
                ls_IC = "NO";

            if (ptacOpening.Contains("With"))
                ls_IC = "NO";


            ls_ICText = Conversions.ToString(ls_IC);
            ls_IPRatingText = Conversions.ToString(ls_IPRating);

            // First match wins. Radius and Geo are reached only by a fixed unit flagged radius or
            // geometric that is not an exterior, sliding or tilt-slide door. A non-fixed radius
            // unit that is not a door becomes TT, and a fixed unit that is also a door takes the
            // door type, so every flag combination ends with one value.
            if (lb_Is4500Fixed && !lb_IsRadius && !lb_IsGeometric)    // a circle is a special Fixed unit
                ls_ConstrType = "Fixed";
            else if (!lb_Is4500Fixed && !lb_IsExteriorDoor && !lb_IsTiltSlide && !lb_IsSlidingDoor)
                ls_ConstrType = "TT";
            else if (lb_IsExteriorDoor)
                ls_ConstrType = "XD";
            else if (lb_IsSlidingDoor)
                ls_ConstrType = "SlidingDoor";  // added for SD sash/frame config 
            else if (lb_IsTiltSlide)
                ls_ConstrType = "TiltSlide";  // added for TiltSlide sash/frame config 
            else if (lb_IsRadius)
                ls_ConstrType = "Radius";
            else if (lb_IsGeometric)
                ls_ConstrType = "Geo";


            // Impact or Hurricane Zone anywhere in the answer is tested before Blast, so an answer
            // naming both gets IP.
            if (IPRatingWindowType.Contains("Impact") || IPRatingWindowType.Contains("Hurricane Zone"))
                ls_IPRating = "IP";
            else if (IPRatingWindowType.Contains("Blast"))
                ls_IPRating = "Blast";

            // Units without glass are priced under the - rating whatever the performance answer
            // says.
            if (Operators.ConditionalCompareObjectEqual(ls_IC, "NO", false))
                ls_IPRating = "-";

            // exterior door variations
            if (Conversions.ToBoolean(Operators.AndObject(Operators.OrObject(lb_IsLooseSashes, Operators.CompareObjectEqual(ls_IC, "NO", false)), Operators.CompareObjectEqual(ls_ConstrType, "XD", false))))
            {
                // Reached only for an XD unit that is a loose sash or has glass code NO. It
                // appends -FIXED or -ACTIVE to the construction type passed to the unit lookup
                // below, using VB late-bound concatenation on the object variable.
                if (lb_IsExteriorDoor)
                {
                    // Single-wide doors compare the hinge answer exactly: S gives XD-FIXED, L or R
                    // gives XD-ACTIVE, and any other answer leaves XD. Two-wide doors are active
                    // when the position flag matches the primary side named in the hinge answer,
                    // such as Primary Left with the left flag, and fixed when the two are
                    // opposite; other combinations leave XD.
                    if (!lb_IsTwoWide)
                    {
                        if (Operators.CompareString(doorHinge, "S", false) == 0)
                            ls_ConstrType = (string)Operators.ConcatenateObject(ls_ConstrType, "-FIXED");

                        // 5/02/2011   "S" is the side light for a single door side lite, slide transom right or slide wide center, which are all fixed swing panels
                        else if (Operators.CompareString(doorHinge, "L", false) == 0 | Operators.CompareString(doorHinge, "R", false) == 0)
                            ls_ConstrType = (string)Operators.ConcatenateObject(ls_ConstrType, "-ACTIVE");
                        // "L" and "R" are prehung doors, which have "L" and "R" hinged doors that are active when ordered by themselves
                    }

                    else if (lb_IsTwoWide)
                    {
                        //   2 wide, either single or plus side lite, for fixed or active
                        if (doorHinge.Contains("Primary Left") & lb_IsSULeft)
                            // 5/02/2011   "Primary Left" and "Primary Right" are 2 wide prehung doors, which have "L" and "R" hinged doors that are active when price of that half  only
                            ls_ConstrType = (string)Operators.ConcatenateObject(ls_ConstrType, "-ACTIVE");
                        else if (doorHinge.Contains("Primary Right") & lb_IsSURight)
                            ls_ConstrType = (string)Operators.ConcatenateObject(ls_ConstrType, "-ACTIVE");
                        else if (doorHinge.Contains("Primary Left") & lb_IsSURight)
                            ls_ConstrType = (string)Operators.ConcatenateObject(ls_ConstrType, "-FIXED");
                        else if (doorHinge.Contains("Primary Right") & lb_IsSULeft)
                            ls_ConstrType = (string)Operators.ConcatenateObject(ls_ConstrType, "-FIXED");
                    }
                }
            }

            // frame and Sash are the same for 4500
            if (lb_IsCompleteUnit && !lb_IsSlidingDoor)
                lf_UnitPrice = oWindow.LookupPricingAttr(Conversions.ToString(ls_IC), "589", Conversions.ToString(ls_ConstrType), Conversions.ToString(ls_IPRating), (int)Math.Round((double)nMinYear));
            else if (lb_IsLooseFrame)
                lf_UnitPrice = oWindow.LookupPricingAttr(Conversions.ToString(ls_IC), "600", Conversions.ToString(ls_ConstrType), Conversions.ToString(ls_IPRating), (int)Math.Round((double)nMinYear));
            else if (Conversions.ToBoolean(Operators.AndObject(lb_IsLooseSashes, Operators.NotObject(Operators.AndObject(lb_IsSUAll, Operators.CompareObjectEqual(ls_ConstrType, "XD", false)))))) // any other loose sash type can be priced identical
                lf_UnitPrice = oWindow.LookupPricingAttr(Conversions.ToString(ls_IC), "601", Conversions.ToString(ls_ConstrType), Conversions.ToString(ls_IPRating), (int)Math.Round((double)nMinYear));

            // lf_UnitPrice comes from the lookup just above. Table 589 is used for complete units
            // other than sliding doors, 600 for loose frames, and 601 for other loose sashes
            // except an all-sash XD pair, with glass code, construction type and rating as
            // arguments; with none of these the rate stays 0. Because XD-ACTIVE and XD-FIXED
            // differ from XD, a suffixed loose sash is priced through 601 here.
            lf_BasePrice = (lf_SizeSqFt * lf_UnitPrice);
            // Rounds to a step of 1 with RoundDirection.Auto; for example 12.00 sq ft at a rate of
            // 25.50 gives 306.
            lf_BasePrice = SharedLibrary.MathHelpers.Round(lf_BasePrice, 1f, TormeVex.GeneralMath.RoundDirection.Auto);

            // a loose hinged XD sash pair is priced as the active plus the fixed sash
            if (Conversions.ToBoolean(Operators.AndObject(lb_IsLooseSashes & lb_IsSUAll,
                                       Operators.CompareObjectEqual(ls_ConstrType, "XD", false))))
            {
                // An all-sash loose XD unit is priced as two sashes of the same area: XD-ACTIVE
                // and XD-FIXED are passed in the rating position of two 601 lookups. The two
                // products are summed unrounded and rounded once, so 12 sq ft at rates of 30 and
                // 20 gives 360 + 240 = 600, replacing the base price from the step above.
                ls_IPRating = "XD-ACTIVE";
                lf_UnitPrice = oWindow.LookupPricingAttr(Conversions.ToString(ls_IC), "601", Conversions.ToString(ls_ConstrType), Conversions.ToString(ls_IPRating), (int)Math.Round((double)nMinYear));
                lf_BasePrice = (lf_SizeSqFt * lf_UnitPrice);
                ls_IPRating = "XD-FIXED";
                lf_UnitPrice = oWindow.LookupPricingAttr(Conversions.ToString(ls_IC), "601", Conversions.ToString(ls_ConstrType), Conversions.ToString(ls_IPRating), (int)Math.Round((double)nMinYear));
                // The fixed-sash amount is held in an object, added through VB late-bound addition
                // and converted back to float.
                lo_FixedPrice = (lf_SizeSqFt * lf_UnitPrice);
                lf_BasePrice = Conversions.ToSingle(Operators.AddObject(lf_BasePrice, lo_FixedPrice));
                lf_BasePrice = SharedLibrary.MathHelpers.Round(lf_BasePrice, 1f, TormeVex.GeneralMath.RoundDirection.Auto);

            }


            // commercial performance sliding doors

            if ((lb_IsSlidingDoor | lb_IsSlidingDoorTransom) & Operators.CompareString(IPRatingWindowType, "Commercial Performance", false) == 0)
            {
                // Commercial Performance sliding doors and transoms, matched exactly on the
                // performance answer, are repriced from table 1684 as edge charge plus area
                // charge. When the unit is a transom or has 1 to 4 panels, this replaces the
                // square-foot price; otherwise the earlier price reaches the loose-part factors
                // unchanged.
                lf_SBasePrice = 0;
                lf_PBasePrice = 0;
                lf_Oversized = 0;

                // Transoms and single panels use the 1Wide rows. For a 35.5 by 95.5 single door
                // the edge is 132 and the area 24, so rates of 2 and 10 give 264 + 240 = 504.
                if (lb_IsSlidingDoorTransom || lf_NumWide == 1)
                {
                    lf_PBasePrice = lf_SizePerimeter * oWindow.LookupPricingAttr("UIList", "1684", "-", Conversions.ToString("1Wide"), (int)Math.Round((double)nMinYear));
                    lf_SBasePrice = lf_Forgent_SquarePrice * oWindow.LookupPricingAttr("SqftList", "1684", "-", Conversions.ToString("1Wide"), (int)Math.Round((double)nMinYear));

                    // Only an exact No Glass answer drops the area charge; the edge charge is
                    // kept.
                    if (Operators.CompareString(glassType, "No Glass", false) == 0)
                        lf_SBasePrice = 0;

                    lf_BasePrice = lf_PBasePrice + lf_SBasePrice;

                    // A transom over 95.5 wide or 29.5 high is recomputed with the same rates and
                    // then multiplied by the Oversized factor.
                    if (lb_IsSlidingDoorTransom && (oWindow.Width > 95.5 | oWindow.Height > 29.5))
                    {
                        lf_PBasePrice = lf_SizePerimeter * oWindow.LookupPricingAttr("UIList", "1684", "-", Conversions.ToString("1Wide"), (int)Math.Round((double)nMinYear));
                        lf_SBasePrice = lf_Forgent_SquarePrice * oWindow.LookupPricingAttr("SqftList", "1684", "-", Conversions.ToString("1Wide"), (int)Math.Round((double)nMinYear));
                        lf_Oversized = oWindow.LookupPricingAttr("Oversized", "1684", "-", "-", (int)Math.Round((double)nMinYear));

                        if (Operators.CompareString(glassType, "No Glass", false) == 0)
                            lf_SBasePrice = 0;

                        lf_BasePrice = (lf_PBasePrice + lf_SBasePrice) * lf_Oversized;
                    }

                    // This block recomputes the price, so it replaces the transom result when both
                    // apply. Like the transom path above it, this path zeroes the glass part for
                    // No Glass.
                    if (lf_NumWide == 1 && (oWindow.Width > 47.5 | oWindow.Height > 95.5))
                    {
                        lf_PBasePrice = lf_SizePerimeter * oWindow.LookupPricingAttr("UIList", "1684", "-", Conversions.ToString("1Wide"), (int)Math.Round((double)nMinYear));
                        lf_SBasePrice = lf_Forgent_SquarePrice * oWindow.LookupPricingAttr("SqftList", "1684", "-", Conversions.ToString("1Wide"), (int)Math.Round((double)nMinYear));
                        lf_Oversized = oWindow.LookupPricingAttr("Oversized", "1684", "-", "-", (int)Math.Round((double)nMinYear));

                        if (Operators.CompareString(glassType, "No Glass", false) == 0)
                            lf_SBasePrice = 0;

                        lf_BasePrice = (lf_PBasePrice + lf_SBasePrice) * lf_Oversized;
                    }

                    // Rounds the single-panel or transom result. A transom whose panel count is 2,
                    // 3 or 4 is repriced again by the next block, because that test starts a
                    // separate if.
                    lf_BasePrice = SharedLibrary.MathHelpers.Round(lf_BasePrice, 1f, TormeVex.GeneralMath.RoundDirection.Auto);

                }
                // Two-panel rates are chosen by width bracket: up to 59.5 uses 5-0, up to 71.5
                // uses 6-0 and up to 95.5 uses 8-0. A wider unit matches no bracket and prices at
                // 0 until the oversize step.
                if (lf_NumWide == 2)
                {
                    if (oWindow.Width <= 59.5) // 5'
                    {
                        lf_PBasePrice = lf_SizePerimeter * oWindow.LookupPricingAttr("UIList", "1684", Conversions.ToString("5-0"), Conversions.ToString("2Wide"), (int)Math.Round((double)nMinYear));
                        lf_SBasePrice = lf_Forgent_SquarePrice * oWindow.LookupPricingAttr("SqftList", "1684", Conversions.ToString("5-0"), Conversions.ToString("2Wide"), (int)Math.Round((double)nMinYear));
                    }
                    else if (oWindow.Width <= 71.5) // 6'
                    {
                        lf_PBasePrice = lf_SizePerimeter * oWindow.LookupPricingAttr("UIList", "1684", Conversions.ToString("6-0"), Conversions.ToString("2Wide"), (int)Math.Round((double)nMinYear));
                        lf_SBasePrice = lf_Forgent_SquarePrice * oWindow.LookupPricingAttr("SqftList", "1684", Conversions.ToString("6-0"), Conversions.ToString("2Wide"), (int)Math.Round((double)nMinYear));
                    }
                    else if (oWindow.Width <= 95.5) // 8'
                    {
                        lf_PBasePrice = lf_SizePerimeter * oWindow.LookupPricingAttr("UIList", "1684", Conversions.ToString("8-0"), Conversions.ToString("2Wide"), (int)Math.Round((double)nMinYear));
                        lf_SBasePrice = lf_Forgent_SquarePrice * oWindow.LookupPricingAttr("SqftList", "1684", Conversions.ToString("8-0"), Conversions.ToString("2Wide"), (int)Math.Round((double)nMinYear));
                    };

                    if (Operators.CompareString(glassType, "No Glass", false) == 0)
                        lf_SBasePrice = 0;

                    lf_BasePrice = lf_PBasePrice + lf_SBasePrice;

                    // Anything over 95.5 in either direction is recomputed with the 8-0 rates
                    // times the Oversized factor, even when a narrower bracket was chosen above;
                    // for example 60 wide by 96 high starts on 6-0 rates and ends on 8-0 rates.
                    if (oWindow.Width > 95.5 | oWindow.Height > 95.5)
                    {
                        lf_PBasePrice = lf_SizePerimeter * oWindow.LookupPricingAttr("UIList", "1684", Conversions.ToString("8-0"), Conversions.ToString("2Wide"), (int)Math.Round((double)nMinYear));
                        lf_SBasePrice = lf_Forgent_SquarePrice * oWindow.LookupPricingAttr("SqftList", "1684", Conversions.ToString("8-0"), Conversions.ToString("2Wide"), (int)Math.Round((double)nMinYear));

                        lf_Oversized = oWindow.LookupPricingAttr("Oversized", "1684", "-", "-", (int)Math.Round((double)nMinYear));

                        if (Operators.CompareString(glassType, "No Glass", false) == 0)
                            lf_SBasePrice = 0;

                        lf_BasePrice = (lf_PBasePrice + lf_SBasePrice) * lf_Oversized;
                    }
                    lf_BasePrice = SharedLibrary.MathHelpers.Round(lf_BasePrice, 1f, TormeVex.GeneralMath.RoundDirection.Auto);
                }
                else if (lf_NumWide == 3)
                {
                    // Three panels have one bracket, 9-0, up to 107.5 wide. A wider unit, or one
                    // over 95.5 high, is recomputed with the same 9-0 rates times the Oversized
                    // factor.
                    if (oWindow.Width <= 107.5) // 9'
                    {
                        lf_PBasePrice = lf_SizePerimeter * oWindow.LookupPricingAttr("UIList", "1684", Conversions.ToString("9-0"), Conversions.ToString("3Wide"), (int)Math.Round((double)nMinYear));
                        lf_SBasePrice = lf_Forgent_SquarePrice * oWindow.LookupPricingAttr("SqftList", "1684", Conversions.ToString("9-0"), Conversions.ToString("3Wide"), (int)Math.Round((double)nMinYear));
                    };

                    if (Operators.CompareString(glassType, "No Glass", false) == 0)
                        lf_SBasePrice = 0;

                    lf_BasePrice = lf_PBasePrice + lf_SBasePrice;

                    if (oWindow.Width > 107.5 | oWindow.Height > 95.5)
                    {
                        lf_PBasePrice = lf_SizePerimeter * oWindow.LookupPricingAttr("UIList", "1684", Conversions.ToString("9-0"), Conversions.ToString("3Wide"), (int)Math.Round((double)nMinYear));
                        lf_SBasePrice = lf_Forgent_SquarePrice * oWindow.LookupPricingAttr("SqftList", "1684", Conversions.ToString("9-0"), Conversions.ToString("3Wide"), (int)Math.Round((double)nMinYear));

                        lf_Oversized = oWindow.LookupPricingAttr("Oversized", "1684", "-", "-", (int)Math.Round((double)nMinYear));

                        if (Operators.CompareString(glassType, "No Glass", false) == 0)
                            lf_SBasePrice = 0;

                        lf_BasePrice = (lf_PBasePrice + lf_SBasePrice) * lf_Oversized;
                    }
                    lf_BasePrice = SharedLibrary.MathHelpers.Round(lf_BasePrice, 1f, TormeVex.GeneralMath.RoundDirection.Auto);
                }
                else if (lf_NumWide == 4)
                {
                    // Four panels follow the same pattern with 12-0 up to 143.5 wide. This branch
                    // does not round itself and relies on the rounding after the loose-part
                    // factors.
                    if (oWindow.Width <= 143.5) // 12'
                    {
                        lf_PBasePrice = lf_SizePerimeter * oWindow.LookupPricingAttr("UIList", "1684", Conversions.ToString("12-0"), Conversions.ToString("4Wide"), (int)Math.Round((double)nMinYear));
                        lf_SBasePrice = lf_Forgent_SquarePrice * oWindow.LookupPricingAttr("SqftList", "1684", Conversions.ToString("12-0"), Conversions.ToString("4Wide"), (int)Math.Round((double)nMinYear));
                    };

                    if (Operators.CompareString(glassType, "No Glass", false) == 0)
                        lf_SBasePrice = 0;

                    lf_BasePrice = lf_PBasePrice + lf_SBasePrice;

                    if (oWindow.Width > 143.5 | oWindow.Height > 95.5)
                    {
                        lf_PBasePrice = lf_SizePerimeter * oWindow.LookupPricingAttr("UIList", "1684", Conversions.ToString("12-0"), Conversions.ToString("4Wide"), (int)Math.Round((double)nMinYear));
                        lf_SBasePrice = lf_Forgent_SquarePrice * oWindow.LookupPricingAttr("SqftList", "1684", Conversions.ToString("12-0"), Conversions.ToString("4Wide"), (int)Math.Round((double)nMinYear));

                        lf_Oversized = oWindow.LookupPricingAttr("Oversized", "1684", "-", "-", (int)Math.Round((double)nMinYear));

                        if (Operators.CompareString(glassType, "No Glass", false) == 0)
                            lf_SBasePrice = 0;

                        lf_BasePrice = (lf_PBasePrice + lf_SBasePrice) * lf_Oversized;
                    }
                }


                // The loose-part factors multiply whatever price was reached: FrameOnly for a
                // loose frame, SashOnly when any single position flag is set, and SashPairOnly
                // when all sashes are. Each test is a separate if, so a unit matching more than
                // one gets every matching factor.
                if (lb_IsLooseFrame)
                    lf_BasePrice *= oWindow.LookupPricingAttr("FrameOnly", "1684", "-", "-", (int)Math.Round((double)nMinYear));

                if (lb_IsLooseSashes & (lb_IsSULeft | lb_IsSURight | lb_IsSUCenter | lb_IsSULeftCenter | lb_IsSURightCenter))
                    lf_BasePrice *= oWindow.LookupPricingAttr("SashOnly", "1684", "-", "-", (int)Math.Round((double)nMinYear));

                if (lb_IsLooseSashes & lb_IsSUAll)
                    lf_BasePrice *= oWindow.LookupPricingAttr("SashPairOnly", "1684", "-", "-", (int)Math.Round((double)nMinYear));

                lf_BasePrice = SharedLibrary.MathHelpers.Round(lf_BasePrice, 1f, TormeVex.GeneralMath.RoundDirection.Auto);
            }

            // Forgent sliding doors, priced by impact price zone

            if ((lb_IsFSCSlidingDoor | lb_IsFSCSlidingDoorTransom | Operators.CompareString(ls_SeriesName, "Teutonic Series", false) == 0 & (lb_IsSlidingDoor | lb_IsSlidingDoorTransom)) &
                !(Operators.CompareString(IPRatingWindowType, "Commercial Performance", false) == 0))
            {
                // Entered for FSC sliding doors or transoms, and for Teutonic Series sliding doors
                // or transoms, because & binds tighter than |. It is never entered for Commercial
                // Performance, so it cannot run after the block above. The 1685 Oversized factor
                // is read here but applied only when the unit's oversized flag is set, not by a
                // size test.
                lf_Forgent_UIPrice = 0;
                lf_Forgent_SqftPrice = 0;
                lf_Forgent_Oversized = oWindow.LookupPricingAttr("Oversized", "1685", "-", "-", (int)Math.Round((double)nMinYear));

                // Zone strings map exactly to the five SqftList tables. Any other zone leaves the
                // list empty, so both rates stay 0 and a unit with 1 to 4 panels prices at 0, with
                // or without the Oversized factor.
                string ls_SqftList = "";
                if (Operators.CompareString(ls_ForgentImpactPriceZone, "FORGENT-IP10", false) == 0)
                    ls_SqftList = "SqftList10";
                else if (Operators.CompareString(ls_ForgentImpactPriceZone, "FORGENT-IP15", false) == 0)
                    ls_SqftList = "SqftList15";
                else if (Operators.CompareString(ls_ForgentImpactPriceZone, "FORGENT-IP20", false) == 0)
                    ls_SqftList = "SqftList20";
                else if (Operators.CompareString(ls_ForgentImpactPriceZone, "FORGENT-IP25", false) == 0)
                    ls_SqftList = "SqftList25";
                else if (Operators.CompareString(ls_ForgentImpactPriceZone, "FORGENT-IP30", false) == 0)
                    ls_SqftList = "SqftList30";

                // Single panels pick the area row by width, up to 29.5, 35.5 or 47.5, only while
                // no taller than 95.5; anything wider or taller uses the 4-0 row. The edge rate
                // row is the same for every single panel.
                if (lf_NumWide == 1)
                {
                    if (ls_SqftList != "")
                    {
                        if (oWindow.Width <= 29.5 & oWindow.Height <= 95.5)
                        {
                            lf_Forgent_SqftPrice = lf_Forgent_SquarePrice * oWindow.LookupPricingAttr(ls_SqftList, "1685", "2-6", "1Wide", (int)Math.Round((double)nMinYear));
                            lf_Forgent_UIPrice = lf_SizePerimeter * oWindow.LookupPricingAttr("UIList", "1685", "-", "1Wide", (int)Math.Round((double)nMinYear));
                        }
                        else if (oWindow.Width <= 35.5 & oWindow.Height <= 95.5)
                        {
                            lf_Forgent_SqftPrice = lf_Forgent_SquarePrice * oWindow.LookupPricingAttr(ls_SqftList, "1685", "3-0", "1Wide", (int)Math.Round((double)nMinYear));
                            lf_Forgent_UIPrice = lf_SizePerimeter * oWindow.LookupPricingAttr("UIList", "1685", "-", "1Wide", (int)Math.Round((double)nMinYear));
                        }
                        else if (oWindow.Width <= 47.5 & oWindow.Height <= 95.5)
                        {
                            lf_Forgent_SqftPrice = lf_Forgent_SquarePrice * oWindow.LookupPricingAttr(ls_SqftList, "1685", "4-0", "1Wide", (int)Math.Round((double)nMinYear));
                            lf_Forgent_UIPrice = lf_SizePerimeter * oWindow.LookupPricingAttr("UIList", "1685", "-", "1Wide", (int)Math.Round((double)nMinYear));
                        }
                        else if (oWindow.Width > 47.5 | oWindow.Height > 95.5)
                        {
                            lf_Forgent_UIPrice = lf_SizePerimeter * oWindow.LookupPricingAttr("UIList", "1685", "-", "1Wide", (int)Math.Round((double)nMinYear));
                            lf_Forgent_SqftPrice = lf_Forgent_SquarePrice * oWindow.LookupPricingAttr(ls_SqftList, "1685", "4-0", "1Wide", (int)Math.Round((double)nMinYear));
                        }
                    }

                    // For example, edge 132 at 2 plus area 24 at 10 gives 504, or 504 times the
                    // Oversized factor when the unit is flagged oversized.
                    if (lb_IsOversized)
                        lf_BasePrice = (lf_Forgent_UIPrice + lf_Forgent_SqftPrice) * lf_Forgent_Oversized;
                    else
                        lf_BasePrice = lf_Forgent_UIPrice + lf_Forgent_SqftPrice;

                    lf_BasePrice = SharedLibrary.MathHelpers.Round(lf_BasePrice, 1f, TormeVex.GeneralMath.RoundDirection.Auto);
                }
                // Two panels are bracketed by width only (5-0, 6-0, 8-0), and here the edge rate
                // row follows the bracket too. A unit over 95.5 wide uses 8-0, but one inside a
                // width bracket that is taller than 95.5 keeps its bracket, unlike the commercial
                // path.
                if (lf_NumWide == 2)
                {
                    if (ls_SqftList != "")
                    {
                        if (oWindow.Width <= 59.5) // 5'
                        {
                            lf_Forgent_SqftPrice = lf_Forgent_SquarePrice * oWindow.LookupPricingAttr(ls_SqftList, "1685", "5-0", "2Wide", (int)Math.Round((double)nMinYear));
                            lf_Forgent_UIPrice = lf_SizePerimeter * oWindow.LookupPricingAttr("UIList", "1685", "5-0", "2Wide", (int)Math.Round((double)nMinYear));
                        }
                        else if (oWindow.Width <= 71.5) // 6'
                        {
                            lf_Forgent_SqftPrice = lf_Forgent_SquarePrice * oWindow.LookupPricingAttr(ls_SqftList, "1685", "6-0", "2Wide", (int)Math.Round((double)nMinYear));
                            lf_Forgent_UIPrice = lf_SizePerimeter * oWindow.LookupPricingAttr("UIList", "1685", "6-0", "2Wide", (int)Math.Round((double)nMinYear));
                        }
                        else if (oWindow.Width <= 95.5) // 8'
                        {
                            lf_Forgent_SqftPrice = lf_Forgent_SquarePrice * oWindow.LookupPricingAttr(ls_SqftList, "1685", "8-0", "2Wide", (int)Math.Round((double)nMinYear));
                            lf_Forgent_UIPrice = lf_SizePerimeter * oWindow.LookupPricingAttr("UIList", "1685", "8-0", "2Wide", (int)Math.Round((double)nMinYear));
                        }
                        else if (oWindow.Width > 95.5 | oWindow.Height > 95.5)
                        {
                            lf_Forgent_UIPrice = lf_SizePerimeter * oWindow.LookupPricingAttr("UIList", "1685", "8-0", "2Wide", (int)Math.Round((double)nMinYear));
                            lf_Forgent_SqftPrice = lf_Forgent_SquarePrice * oWindow.LookupPricingAttr(ls_SqftList, "1685", "8-0", "2Wide", (int)Math.Round((double)nMinYear));
                        }
                    }

                    if (lb_IsOversized)
                        lf_BasePrice = (lf_Forgent_UIPrice + lf_Forgent_SqftPrice) * lf_Forgent_Oversized;
                    else
                        lf_BasePrice = lf_Forgent_UIPrice + lf_Forgent_SqftPrice;

                    lf_BasePrice = SharedLibrary.MathHelpers.Round(lf_BasePrice, 1f, TormeVex.GeneralMath.RoundDirection.Auto);
                }
                // With a zone list found, three panels use the 9-0 rows at any size, since the
                // second test covers every width over 107.5.
                if (lf_NumWide == 3)
                {
                    if (ls_SqftList != "")
                    {
                        if (oWindow.Width <= 107.5) // 9'
                        {
                            lf_Forgent_SqftPrice = lf_Forgent_SquarePrice * oWindow.LookupPricingAttr(ls_SqftList, "1685", "9-0", "3Wide", (int)Math.Round((double)nMinYear));
                            lf_Forgent_UIPrice = lf_SizePerimeter * oWindow.LookupPricingAttr("UIList", "1685", "9-0", "3Wide", (int)Math.Round((double)nMinYear));
                        }
                        else if (oWindow.Width > 107.5 | oWindow.Height > 95.5)
                        {
                            lf_Forgent_UIPrice = lf_SizePerimeter * oWindow.LookupPricingAttr("UIList", "1685", "9-0", "3Wide", (int)Math.Round((double)nMinYear));
                            lf_Forgent_SqftPrice = lf_Forgent_SquarePrice * oWindow.LookupPricingAttr(ls_SqftList, "1685", "9-0", "3Wide", (int)Math.Round((double)nMinYear));
                        }
                    }

                    if (lb_IsOversized)
                        lf_BasePrice = (lf_Forgent_UIPrice + lf_Forgent_SqftPrice) * lf_Forgent_Oversized;
                    else
                        lf_BasePrice = lf_Forgent_UIPrice + lf_Forgent_SqftPrice;

                    lf_BasePrice = SharedLibrary.MathHelpers.Round(lf_BasePrice, 1f, TormeVex.GeneralMath.RoundDirection.Auto);
                }
                // With a zone list found, four panels likewise always use the 12-0 rows.
                if (lf_NumWide == 4)
                {
                    if (ls_SqftList != "")
                    {
                        if (oWindow.Width <= 143.5) // 12'
                        {
                            lf_Forgent_SqftPrice = lf_Forgent_SquarePrice * oWindow.LookupPricingAttr(ls_SqftList, "1685", "12-0", "4Wide", (int)Math.Round((double)nMinYear));
                            lf_Forgent_UIPrice = lf_SizePerimeter * oWindow.LookupPricingAttr("UIList", "1685", "12-0", "4Wide", (int)Math.Round((double)nMinYear));
                        }
                        else if (oWindow.Width > 143.5 | oWindow.Height > 95.5)
                        {
                            lf_Forgent_UIPrice = lf_SizePerimeter * oWindow.LookupPricingAttr("UIList", "1685", "12-0", "4Wide", (int)Math.Round((double)nMinYear));
                            lf_Forgent_SqftPrice = lf_Forgent_SquarePrice * oWindow.LookupPricingAttr(ls_SqftList, "1685", "12-0", "4Wide", (int)Math.Round((double)nMinYear));
                        }
                    }

                    if (lb_IsOversized)
                        lf_BasePrice = (lf_Forgent_UIPrice + lf_Forgent_SqftPrice) * lf_Forgent_Oversized;
                    else
                        lf_BasePrice = lf_Forgent_UIPrice + lf_Forgent_SqftPrice;

                    lf_BasePrice = SharedLibrary.MathHelpers.Round(lf_BasePrice, 1f, TormeVex.GeneralMath.RoundDirection.Auto);
                }

                // These loose-part factors also come from table 1684. Unlike the commercial path,
                // only the left and right single positions trigger SashOnly, so a center-only
                // loose sash gets no sash factor.
                if (lb_IsLooseFrame)
                    lf_BasePrice *= oWindow.LookupPricingAttr("FrameOnly", "1684", "-", "-", (int)Math.Round((double)nMinYear));

                if (lb_IsLooseSashes & (lb_IsSULeft | lb_IsSURight))
                    lf_BasePrice *= oWindow.LookupPricingAttr("SashOnly", "1684", "-", "-", (int)Math.Round((double)nMinYear));

                if (lb_IsLooseSashes & lb_IsSUAll)
                    lf_BasePrice *= oWindow.LookupPricingAttr("SashPairOnly", "1684", "-", "-", (int)Math.Round((double)nMinYear));

                lf_BasePrice = SharedLibrary.MathHelpers.Round(lf_BasePrice, 1f, TormeVex.GeneralMath.RoundDirection.Auto);
            }

            // Loose tilt-slide sashes not priced as a full set are split evenly by the wide flags,
            // checked two, three, then four; for example 900 for a two-wide unit becomes 450. The
            // quotient is not rounded again, and a unit with none of these flags keeps its full
            // price.
            if (Conversions.ToBoolean(Operators.AndObject(Operators.AndObject(Operators.CompareObjectEqual(ls_ConstrType, "TiltSlide", false), (object)lb_IsLooseSashes), (object)!lb_IsSUAll)))
            {
                if (lb_IsTwoWide)
                    lf_BasePrice /= 2;
                else if (lb_IsThreeWide)
                    lf_BasePrice /= 3;
                else if (lb_IsFourWide)
                    lf_BasePrice /= 4;
            }

            return lf_BasePrice;
        }
    }
}
