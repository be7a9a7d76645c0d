/*
 * Prices window hardware add-ons by reading configuration answers and sash-type flags for a
 * window, then fetching amounts from price book 7 with LookupPricingAttr. Each private method
 * works the same way: it climbs ParentWindow links to the top-level window, collects question
 * back-end values and CC_Is* flags, picks row and column keys from them, and returns a float cost.
 * The methods share no state, so they can be called in any order. A method returns 0 when its
 * conditions pick no lookup.
 */
using System;
using SharedLibrary;
using WeltaRia;
using ZALDETIA.Interface.AddIn;
using ZALDETIA.Interface.Process;
using TormeVex;
using Microsoft.VisualBasic;

namespace WeltaRia.DaldaZa
{
    public partial class Pricing_JK_2020 : VSADaldaZa
    {

        //*************************************************************************************************************
        private float PivotDoorLockPullPrice(VSACommon oCommon, Window oWindow)
        {

            // Walks the parent chain so the hardware questions are read from the top-level window,
            // while the pull height below comes from the window passed in.
            WindowList oSubUnits;
            int nPriceBook;
            Window base_window = oWindow;
            float Pull_Price_Cost = 0.0f;
            nPriceBook = 7;			// 7 for US Bookshelf
            float Pull_Height;
            string Pull_Range = "";

            // Get the base window
            while (base_window.ParentWindow != null)
            {
                base_window = (Window)base_window.ParentWindow;
            }

            string sMessage = "";
            // sMessage is reset before each call because it is passed by ref and may be written by
            // the previous call.
            string Hardware_Type = CSSharedFunctions.GetQuestionCurrentBackEndValue(base_window, "Hardware-Accessories", "Door Hardware", true, ref sMessage);
            sMessage = "";
            string Hardware_Color = CSSharedFunctions.GetQuestionCurrentBackEndValue(base_window, "Hardware-Accessories", "Hardware Color", true, ref sMessage);



            // Assumes the window has at least one movable sub unit, because index 0 is read with
            // no count check; only the first one's height sets the price row.
            oSubUnits = oWindow.SubUnits.GetByType(SubUnitTypes.MOVABLE);
            // The height decides the row: for example 100 falls past 96 and into the 108 branch,
            // so the row is "Range108". Heights above 120 match no branch, so Pull_Range keeps its
            // initial value.
            Pull_Height = oSubUnits[0].Height;

            //Determine the Pull Price Row 
            if (Pull_Height <= 96)
                { Pull_Range = "Range96"; }
            else if (Pull_Height <= 108)
                { Pull_Range = "Range108"; }
            else if (Pull_Height <= 120)
                { Pull_Range = "Range120"; }
            
            //Return the Door Handle Cost
            Pull_Price_Cost = base_window.LookupPricingAttr(Hardware_Color, "1753", Pull_Range,"-",nPriceBook);
   
            // The hardware colour is the row key, and this lookup runs on the top-level window
            // instead of DataAccess, unlike the other methods.
            return Pull_Price_Cost;
                      
        }
        //*************************************************************************************************************
        private float OperatingLockingHardwarePrice(VSACommon oCommon, Window oWindow)
        {
            bool bIsFrenchEggCrate;
            bool bCompleteUnit;
            bool bLooseFrame;
            bool bLooseSash;

            int nPriceBook;

            float Operating_locking_price = 0.0f;

            // The base window is needed only for the XL casement test further down; every question
            // in this method is read from the window passed in.
            Window base_window = oWindow;
            // Get the base window
            while (base_window.ParentWindow != null)
            {
                base_window = (Window)base_window.ParentWindow;
            }

            nPriceBook = 7;			// 7 for US Bookshelf
            string Price_Item = "";
            string Subsetting = "";
            // Only the exact series name "Ultra Series" selects the "Ultra" row; any other series,
            // including a different spelling, is priced as "NonUltra".
            string Material = oWindow.SeriesName.ToString();

            string sMessage = "";
            // The combined and locking-hardware answers are read, but only the operating hardware
            // answer affects the price.
            string Operating_Locking_Hardware = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Hardware-Accessories", "Operating/Locking Hardware", true, ref sMessage);
            sMessage = "";
            string Operating_Hardware = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Hardware-Accessories", "Operating Hardware", true, ref sMessage);
            sMessage = "";
            string Locking_Hardware = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Hardware-Accessories", "Locking Hardware", true, ref sMessage);
            sMessage = "";
            string Hopper_vent_type = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Unit", "Sub Unit Type", true, ref sMessage);

             bIsFrenchEggCrate = CSSharedFunctions.CC_IsFrenchCasement(oWindow);
             bCompleteUnit = CSSharedFunctions.CC_IsCompleteUnit(oWindow);
             bLooseSash = CSSharedFunctions.CC_IsLooseSash(oWindow);
             bLooseFrame = CSSharedFunctions.CC_IsLooseFrame(oWindow);
             
            //Determine the Window Type and Material for the Row
            if (Material == "Ultra Series")
                { Price_Item = "Ultra"; }
            else
                { Price_Item = "NonUltra"; } 
            // The first true flag wins, so a window flagged both complete and loose sash is priced
            // as "Unit". If none is true, Subsetting stays empty.
            if (bCompleteUnit)
            { Subsetting = "Unit"; }
            else if (bLooseSash)
            { Subsetting = "Sash Only"; }
            else if (bLooseFrame)
            { Subsetting = "Frame Only"; }


            // Single & evaluates both sides, so the XL casement check runs even when the hardware
            // is not stainless steel. Any other hardware leaves the price at 0.
            if (Operating_Hardware == "Stainless Steel" & !CSSharedFunctions.CC_IsXLCasement(base_window))
            { Operating_locking_price = DataAccess.LookupPricingAttr(Price_Item, "1692", Subsetting, "-", nPriceBook); }

            // A French casement sold as a loose sash with sub unit type "All" pays twice the
            // looked-up amount, for example 40 becomes 80. A zero price stays zero.
            if (bIsFrenchEggCrate && bLooseSash && Hopper_vent_type == "All")
                Operating_locking_price *= 2;

            return Operating_locking_price;
        }
        //*************************************************************************************************************
        private float NoLockPrice(VSACommon oCommon, Window oWindow)
        {
            // Of the sash-position flags, only top, bottom, left and right change the price here;
            // bAll is read but not used.
            bool bDoubleHung, bSingleHung, bDoubleSlider, bSashKit, bAll, bTop, bBottom, bLeft, bRight; 
            
            Window base_window = oWindow;

            int nPriceBook;
            float Pricebook_Cost = 0.0f;

            // Get the base window
            while (base_window.ParentWindow != null)
            {
                base_window = (Window)base_window.ParentWindow;
            }

            nPriceBook = 7;			// 7 for US Bookshelf

            string Hardware_Included_No_Lock = "Yes";
            string Material = oWindow.SeriesName.ToString();
            object Unit_Product_Type = oWindow.ProductType.ToString();
            string sMessage = "";
            string Unit_Model = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Unit", "Model", true, ref sMessage);
            sMessage = "";
            string Hardware_Color = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Hardware-Accessories", "Hardware Color", true, ref sMessage);

            bDoubleHung = CSSharedFunctions.CC_IsDoubleHung(oWindow);
            bSingleHung = CSSharedFunctions.CC_IsSingleHung(oWindow);
            bDoubleSlider = CSSharedFunctions.CC_IsDoubleSlider(oWindow);
            bSashKit = CSSharedFunctions.CC_IsSashKit(oWindow);
            bAll = CSSharedFunctions.CC_IsSUAll(oWindow);
            bTop = CSSharedFunctions.CC_IsSUTop(oWindow);
            bBottom = CSSharedFunctions.CC_IsSUBottom(oWindow);
            bLeft = CSSharedFunctions.CC_IsSULeft(oWindow);
            bRight= CSSharedFunctions.CC_IsSURight(oWindow);

            // All three conditions must hold: the Traditional model, one of the four hung, slider
            // or sash-kit types, and the "No Lock No Prep" colour answer. Non-short-circuit & and
            // | mean every flag is still evaluated.
            if (Unit_Model == "Traditional" & (bDoubleHung | bSingleHung | bDoubleSlider | bSashKit) & Hardware_Color == "No Lock No Prep")
            {
                Pricebook_Cost = DataAccess.LookupPricingAttr("DH Traditional No Lock No Prep Charge 2017", "0", Hardware_Included_No_Lock, "", nPriceBook);
                // A single sash position (top, bottom, left or right) gets half the charge, so
                // 30.00 becomes 15.00.
                if (bTop | bBottom | bRight | bLeft)
                {
                    Pricebook_Cost /= 2;
                    // Halving can leave a fraction of a cent, as 25.05 gives 12.525, so the result
                    // is rounded to the nearest 0.01.
                    Pricebook_Cost = (float)MathHelpers.Round((double)Pricebook_Cost, 0.01, CommonLibrary.GeneralMath.RoundDirection.Nearest);
                }

            }

            // Either branch returns the computed cost, which is 0 when the conditions above did
            // not match.
            if (Pricebook_Cost != 0)
                return Pricebook_Cost;
            else
                return 0.0f;
        }
        //*************************************************************************************************************
        private float MajestaHardwarePrice(VSACommon oCommon, Window oWindow)
        {

            bool bDoubleHung, bSingleHung, bDoubleSlider, bSashKit, bAll, bTop, bBottom, bLeft, bRight;

            Window base_window = oWindow;
            int nPriceBook;
            float Pricebook_Cost = 0.0f;

            // Get the base window
            while (base_window.ParentWindow != null)
            {
                base_window = (Window)base_window.ParentWindow;
            }

            nPriceBook = 7;			// 7 for US Bookshelf

            string Hardware_Included_No_Lock = "Yes";
            string Material = oWindow.SeriesName.ToString();
            object Unit_Product_Type = oWindow.ProductType.ToString();

            string sMessage = "";
            string unit_type = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Unit", "Unit Type", true, ref sMessage);
            sMessage = "";
            string Unit_Model = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Unit", "Model", true, ref sMessage);
            sMessage = "";
            string Hardware_lock_type = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Hardware-Accessories", "Hoppe Lock", true, ref sMessage);
            sMessage = "";
            string Amount_of_Check_Rail_Locks = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Hardware-Accessories", "Amount of Check Rail Locks", true, ref sMessage);
            sMessage = "";
            string Check_Rail_Lock_Color_Prep = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Hardware-Accessories", "Check Rail Lock Color/Prep", true, ref sMessage);

            bDoubleHung = CSSharedFunctions.CC_IsDoubleHung(oWindow);
            bSingleHung = CSSharedFunctions.CC_IsSingleHung(oWindow);
            bDoubleSlider = CSSharedFunctions.CC_IsDoubleSlider(oWindow);
            bSashKit = CSSharedFunctions.CC_IsSashKit(oWindow);
            bAll = CSSharedFunctions.CC_IsSUAll(oWindow);
            bTop = CSSharedFunctions.CC_IsSUTop(oWindow);
            bBottom = CSSharedFunctions.CC_IsSUBottom(oWindow);
            bLeft = CSSharedFunctions.CC_IsSULeft(oWindow);
            bRight = CSSharedFunctions.CC_IsSURight(oWindow);

            // Only the Majesta model gets a price, and frame-only units are excluded. Every lock
            // and check-rail charge below sits inside this block.
            if (Unit_Model == "Majesta" & (unit_type != "Frame Only"))
            {
                // For a complete unit, the lock answer itself is the row key, unless it is "Top
                // and Bottom Locks", which gets no lock charge here.
                if (Hardware_lock_type != "Top and Bottom Locks" & unit_type == "Complete Unit")
                { Pricebook_Cost = DataAccess.LookupPricingAttr(Hardware_lock_type, "2", "-", "-", nPriceBook); }

                // A "No Lock" answer on a sash-only order replaces any earlier value. A top sash
                // is priced as "Bottom Lock Only", a bottom sash as "Top Lock Only", and an
                // all-sash order as "No Lock". The tests run in that order, so the first matching
                // flag wins.
                if (bTop & Hardware_lock_type == "No Lock")
                { Pricebook_Cost = DataAccess.LookupPricingAttr("Bottom Lock Only", "2", "-", "-", nPriceBook); }
                else if (bBottom & Hardware_lock_type == "No Lock")
                { Pricebook_Cost = DataAccess.LookupPricingAttr("Top Lock Only", "2", "-", "-", nPriceBook); }
                else if (bAll & Hardware_lock_type == "No Lock")
                { Pricebook_Cost = DataAccess.LookupPricingAttr("No Lock", "2", "-", "-", nPriceBook); }

            // Check-rail locks are added on top of the lock charge, at one per-lock price times
            // the count. For example, a per-lock price of 12 with "3" adds 36. Any other count
            // answer adds nothing.
            if (Amount_of_Check_Rail_Locks == "2")
            {
                Pricebook_Cost += (DataAccess.LookupPricingAttr(Check_Rail_Lock_Color_Prep, "2", "-", "-", nPriceBook) * 2);

            }
            else if (Amount_of_Check_Rail_Locks == "3")
            {
                Pricebook_Cost += (DataAccess.LookupPricingAttr(Check_Rail_Lock_Color_Prep, "2", "-", "-", nPriceBook) * 3);
            }
            }

                // Returns the accumulated lock and check-rail total, which is 0 for non-Majesta or
                // frame-only units.
                if (Pricebook_Cost != 0)
                    return Pricebook_Cost;
                else
                    return 0.0f;
            }
        //*************************************************************************************************************
        private float SlidingWindowFingerPullPrice(VSACommon oCommon, Window oWindow)
        {
            bool bCompleteUnit, bLooseSash, bSingleSliding, bDoubleSliding, bTripleSliding, bQuadSliding,
                bSUAll, bSULeft, bSURight, bSULeftandRight, bSULeftCenter, bSURightCenter;
            // The price book is held as a float here, so each lookup rounds it back to the integer
            // 7.
            float nPriceBook;
            Window base_window = oWindow;
            float Pricebook_Cost = 0.0f;
            // Get the base window
            while (base_window.ParentWindow != null)
            {
                base_window = (Window)base_window.ParentWindow;
            }

            nPriceBook = 7;			// 7 for US Bookshelf
            // The fixed "Yes" string is the row key for every finger-pull lookup below.
            string Hardware_Included_No_Lock = "Yes";
            


            // Only the complete-unit and loose-sash flags choose a branch. A window that is
            // neither gets no finger-pull price.
            bCompleteUnit = CSSharedFunctions.CC_IsCompleteUnit(oWindow);
            bLooseSash = CSSharedFunctions.CC_IsLooseSash(oWindow);
            bSingleSliding = CSSharedFunctions.CC_IsSingleSliding(oWindow);
            bDoubleSliding = CSSharedFunctions.CC_IsDoubleSliding(oWindow);
            bTripleSliding = CSSharedFunctions.CC_IsTripleSliding(oWindow);
            bQuadSliding = CSSharedFunctions.CC_IsQuadSliding(oWindow);
            bSUAll = CSSharedFunctions.CC_IsSUAll(oWindow);
            bSULeft = CSSharedFunctions.CC_IsSULeft(oWindow);
            bSURight = CSSharedFunctions.CC_IsSURight(oWindow);
            bSULeftandRight = CSSharedFunctions.CC_IsSULeftandRight(oWindow);
            bSULeftCenter = CSSharedFunctions.CC_IsSULeftCenter(oWindow);
            bSURightCenter = CSSharedFunctions.CC_IsSURightCenter(oWindow);

            string sMessage = "";
            string Hardware_Finger_Pull = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Hardware-Accessories", "Finger Pull", true, ref sMessage);

            // A pull is priced only for a real selection: "None", "Prep Only" and an empty answer
            // all skip pricing.
            if (Hardware_Finger_Pull != "None" & !(Hardware_Finger_Pull == "Prep Only" | Hardware_Finger_Pull == ""))
            {
                // On a complete unit, a single slider has one pull, while double, triple and quad
                // sliders are charged for two. Other unit types stay at 0.
                if (bCompleteUnit)
                {
                    if (bSingleSliding)
                    { Pricebook_Cost = DataAccess.LookupPricingAttr(Hardware_Included_No_Lock, "7", "-", "-", (int)Math.Round(nPriceBook)); }
                    else if (bDoubleSliding | bTripleSliding | bQuadSliding)
                    { Pricebook_Cost = DataAccess.LookupPricingAttr(Hardware_Included_No_Lock, "7", "-", "-", (int)Math.Round(nPriceBook)) * 2; }


                }
                else if (bLooseSash)
                {
                    // On a loose sash, one pull is charged for a single slider, for a double or
                    // triple slider with the left or right sash, or for a quad slider not ordered
                    // as all sashes. Because this branch is tested first, a combination that
                    // matches both branches is charged for one pull.
                    if (bSingleSliding | ((bDoubleSliding | bTripleSliding) & (bSULeft | bSURight)) | (bQuadSliding & !bSUAll))
                    { Pricebook_Cost = DataAccess.LookupPricingAttr(Hardware_Included_No_Lock, "7", "-", "-", (int)Math.Round(nPriceBook)); }
                    else if (((bDoubleSliding | bTripleSliding | bQuadSliding) & bSUAll) | (bTripleSliding & bSULeftandRight))
                    { Pricebook_Cost = DataAccess.LookupPricingAttr(Hardware_Included_No_Lock, "7", "-", "-", (int)Math.Round(nPriceBook)) * 2; }

                }
            }


            // Returns the one-pull or two-pull lookup amount, or 0 when no branch applied.
            return Pricebook_Cost;

        }
	}

}
