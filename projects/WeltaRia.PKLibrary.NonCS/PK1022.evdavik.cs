/*
 * Computes the interior finish price of one window or door unit as a float, and returns zero for
 * other shapes. It climbs to the top-level window to read the finish and color answers and the
 * product-type flags, but takes size and unit answers from the given window. A white interior
 * color choice sets a multiplier that is applied at the end, and unit size is sorted into big or
 * small for each product family. Windows are priced from width plus height times finish rates;
 * doors are priced from frame and panel rates chosen by panel count and panel style. All rates
 * come from pricing-attribute lookups, and the result is rounded before it is returned.
 */
using System.Windows.Forms;
using System.Collections;
using System.Drawing;
using WeltaRia;
using Microsoft.VisualBasic;
using Microsoft.VisualBasic.CompilerServices;
using SharedLibrary;
namespace WeltaRia.PKLibrary
{
    public partial class Pricing_MM_2020 : VSAPKLibrary
    {
		/// <summary>
		/// Finish questions and type flags come from the unit's top-level window, so a subunit is
		/// priced with its parent's finish choices but its own dimensions. Returns 0 for other
		/// shapes and for units flagged as neither window nor door.
		/// </summary>
		private float InteriorFinishPrice2020(VSACommon oCommon, Window oWindow)
		{
			bool bIsInswingFrenchCasement;
			bool bIsFrenchCasement;
			bool bIsCasementTransomPicture;
			bool bIsCasement;
			bool bIsDoubleHung;
			bool bIsSingleHung;
			bool bIsAwning;
			bool bIsDoubleSingleHungTransom;
			bool bIsDirectSet;
			bool bIsVistaLuxeDirectSet;
			bool bIsVistaLuxeCasementAwningDirectSet;
			bool bIsCasementBay;
			bool bIsCasementBow;
			bool bIsDoubleHungBay;
			bool bIsInswingCasement;
			bool bIsDoor;
			bool bIsWindow;
			bool bIsRectangle;
			bool bIsSlidingDoorTransom;
			bool bIsSwingingDoorTransom;
			bool bIsRadiusHead;
			bool bIsCasementProduct;
			bool bIsDoubleHungProduct;
			bool bIsDoubleSingleHungStudio;
			bool bIsCompleteUnit;
			bool bIsLooseFrame;
			bool bIsLooseSash;
			bool bIsPocketWindow;
			bool bIsSingleSliding;
			bool bIsDoubleSliding;
			bool bIsTripleSliding;
			bool bIsQuadSliding;
			bool bIsSashKit;
			bool bIsDoubleSlider;
			bool bIsTripleSlider;
			bool bIsTiltTurn;
			bool bIsSingleHungBay;
			bool bIsSUAll;
			bool bIsSULeft;
			bool bIsSURight;
			bool bIsSULeftandRight;
			bool bIsSUCenter;
			bool bIsSUTop;
			bool bIsSUBottom;
			bool bIsSULeftCenter;
			bool bIsSURightCenter;
			bool bIsNewKDoorPanels;
			//floats
			float dblUnitWin;
			float dblUnitHeight;
			float dblFrameAdderPrice;
			float dblDirectSetAdder;
			float dblFiberglassDoorAdder;
			float dblMullGlassField;
			float dblDoorSidelite1Field;
			float dblDoorSidelite2Field;
			float dblFieldArea;
			//strings
			string strColorSash;
			string strColorFrame;
			string strColor;
			string strInteriorColor;
			string strSashColor;
			string strFrameColor;
			//windows
			Window oTopWindow;
			AVSAWrapping oTopWrapping;
			MullHelpers.SubMullGroup oTopSmg;
			//floats
			float dblHowManyPanelsWide = 0;
			float dblSpecialMullGlassPrice;
			float dblCasementDoorPricing;
			float dblDoublehungDoorPricing;
			float dblSlidingDoorPricing;
			float dblCasemenMiscUpTOutch;
			float dblDoublehungMiscMedPriceCode;
			float dblSlidingMiscMedPriceCode;
			float dblSlidingMiscMedMedPriceCode;
			float dblDoorPanelPrice = 0;
			float dblUnitPrice = 0;
			float dblOversizeAdder = 0;
			float dblShapeAdder = 0;
			float dblDirectSetPrice = 0;
			float dblColorAdderSash = 0;
			float dblColorAdderFrame = 0;
			float dblColorAdderMullGlass = 0;
			float dblTotalSubUnitWin = 0;
			float dblTotalSubUnitHgt = 0;
			float dblApplySpecialMullGlassDiscount = 1;
			//strings
			string strColorField;
			string strColorSashField;
			string strColorFrameField;
			string strColorCapNA;
			string strUnitHingeField;
			string strUnitModelField;
			string strUnitPanelStyle;
			string strUnitSashMaterial;
			string strFrameMaterial;
			string strExtNotUsed;
			string StrColorSashFB;

			dblUnitPrice = 0;
			dblColorAdderMullGlass = 0;
			dblColorAdderSash = 0;
			dblColorAdderFrame = 0;

			// Follows parent links until it reaches a window with no parent; a unit without a
			// parent is its own top window.
			oTopWindow = oWindow;
			while (oTopWindow.ParentWindow != null)
			{
				oTopWindow = (Window)oTopWindow.ParentWindow;
			}
			oTopSmg = MullHelpers.GetSMGFromWindow(oTopWindow);
			oTopWrapping = oTopWindow.ParentWrapping;
			
			
			// Other shapes exit here with 0, before any question is read or any rate is looked up.
			if (CSSharedFunctions.CC_IsOtherShape(oWindow))
			{
				return (float)dblUnitPrice;
			}

			// "Yes" is the first key for the white-multiplier lookup and the door adder lookup
			// below; it is not a color.
			strFrameMaterial = "Yes";
			strColorFrameField = "Interior Frame Finish";
			strColorField = "Interior Finish";
			strColorSashField = "Interior Sash Finish";
			strExtNotUsed = "";
			// The three finish answers (frame, whole interior and sash) become the rate keys
			// below. Each call resets the unused ref output first.
			strColorFrame = CSSharedFunctions.GetQuestionCurrentBackEndValue(oTopWindow, "Species-Finish-Color", strColorFrameField, true, ref strExtNotUsed);
			strExtNotUsed = "";
			strColor = CSSharedFunctions.GetQuestionCurrentBackEndValue(oTopWindow, "Species-Finish-Color", strColorField, true, ref strExtNotUsed);
			strExtNotUsed = "";
			strColorSash = CSSharedFunctions.GetQuestionCurrentBackEndValue(oTopWindow, "Species-Finish-Color", strColorSashField, true, ref strExtNotUsed);
			
			
			// The three color answers are read under new field names. They matter only when a
			// finish is "Colored Prefinish", where they decide the white handling.
			strColorFrameField = "Interior Frame Color";
			strColorField = "Interior Color";
			strColorSashField = "Interior Sash Color";
			strExtNotUsed = "";
			strFrameColor = CSSharedFunctions.GetQuestionCurrentBackEndValue(oTopWindow, "Species-Finish-Color", strColorFrameField, true, ref strExtNotUsed);
			strExtNotUsed = "";
			strInteriorColor = CSSharedFunctions.GetQuestionCurrentBackEndValue(oTopWindow, "Species-Finish-Color", strColorField, true, ref strExtNotUsed);
			strExtNotUsed = "";
			strSashColor = CSSharedFunctions.GetQuestionCurrentBackEndValue(oTopWindow, "Species-Finish-Color", strColorSashField, true, ref strExtNotUsed);
			strExtNotUsed = "";
			strColorCapNA = CSSharedFunctions.GetQuestionCurrentBackEndValue(oTopWindow, "Species-Finish-Color", "Match All Interior Colors", true, ref strExtNotUsed);
			strExtNotUsed = "";
			// Hinging, panel style and sash material come from the unit itself, not the top
			// window, so subunits with different settings can price differently.
			strUnitHingeField = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Unit", "Hinging", true, ref strExtNotUsed);
			strExtNotUsed = "";
			strUnitModelField = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Unit", "Model", true, ref strExtNotUsed);
			strExtNotUsed = "";
			strUnitPanelStyle = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Unit", "Panel Style", true, ref strExtNotUsed);
			strExtNotUsed = "";
			strUnitSashMaterial = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Unit", "Sash Material", true, ref strExtNotUsed);
			// Every product-type and scope flag is taken from the top window. The size tests
			// further down pair these flags with this unit's own width and height.
			bIsInswingFrenchCasement = CSSharedFunctions.CC_IsInswingFrenchCasement(oTopWindow);
			bIsFrenchCasement = CSSharedFunctions.CC_IsFrenchCasement(oTopWindow);
			bIsPocketWindow = CSSharedFunctions.CC_IsPocketWindow(oTopWindow);
			bIsDoubleHung = CSSharedFunctions.CC_IsDoubleHung(oTopWindow);
			bIsSingleHung = CSSharedFunctions.CC_IsSingleHung(oTopWindow);
			bIsAwning = CSSharedFunctions.CC_IsAwning(oTopWindow);
			bIsCasementTransomPicture = CSSharedFunctions.CC_IsCasementTransomPicture(oTopWindow);
			bIsCasement = CSSharedFunctions.CC_IsCasement(oTopWindow);
			bIsDoubleHungProduct = CSSharedFunctions.CC_IsDoubleHungProduct(oTopWindow);
			bIsDoubleSingleHungTransom = CSSharedFunctions.CC_IsDoubleSingleHungTransom(oTopWindow);
			bIsCasementProduct = CSSharedFunctions.CC_IsCasementProduct(oTopWindow);
			bIsInswingCasement = CSSharedFunctions.CC_IsInswingCasement(oTopWindow);
			bIsSingleSliding = CSSharedFunctions.CC_IsSingleSliding(oTopWindow);
			bIsDoubleSliding = CSSharedFunctions.CC_IsDoubleSliding(oTopWindow);
			bIsTripleSliding = CSSharedFunctions.CC_IsTripleSliding(oTopWindow);
			bIsQuadSliding = CSSharedFunctions.CC_IsQuadSliding(oTopWindow);
			bIsDoubleSlider = CSSharedFunctions.CC_IsDoubleSlider(oTopWindow);
			bIsDoubleSingleHungStudio = CSSharedFunctions.CC_IsDoubleSingleHungStudio(oTopWindow);
			bIsTripleSlider = CSSharedFunctions.CC_IsTripleSlider(oTopWindow);
			bIsSashKit = CSSharedFunctions.CC_IsSashKit(oTopWindow);
			bIsTiltTurn = CSSharedFunctions.CC_IsTiltTurn(oTopWindow);
			bIsSlidingDoorTransom = CSSharedFunctions.CC_IsSlidingDoorTransom(oTopWindow);
			bIsSwingingDoorTransom = CSSharedFunctions.CC_IsSwingingDoorTransom(oTopWindow);
			bIsCasementBay = CSSharedFunctions.CC_IsCasementBay(oTopWindow);
			bIsCasementBow = CSSharedFunctions.CC_IsCasementBow(oTopWindow);
			bIsDoubleHungBay = CSSharedFunctions.CC_IsDoubleHungBay(oTopWindow);
			bIsSingleHungBay = CSSharedFunctions.CC_IsSingleHungBay(oTopWindow);
			bIsDoor = CSSharedFunctions.CC_IsDoor(oTopWindow);
			bIsWindow = CSSharedFunctions.CC_IsWindow(oTopWindow);
			bIsRectangle = CSSharedFunctions.CC_IsRectangle(oTopWindow);
			bIsDirectSet = CSSharedFunctions.CC_IsDirectSet(oTopWindow);
			bIsVistaLuxeDirectSet = CSSharedFunctions.CC_IsVistaLuxeDirectSet(oTopWindow);
			bIsVistaLuxeCasementAwningDirectSet = CSSharedFunctions.CC_IsVistaLuxeCasementAwningDirectSet(oTopWindow);
			bIsRadiusHead = CSSharedFunctions.CC_IsRadiusHead(oTopWindow);
			bIsCompleteUnit = CSSharedFunctions.CC_IsCompleteUnit(oTopWindow);
			bIsLooseSash = CSSharedFunctions.CC_IsLooseSash(oTopWindow);
			bIsLooseFrame = CSSharedFunctions.CC_IsLooseFrame(oTopWindow);
			bIsSUAll = CSSharedFunctions.CC_IsSUAll(oTopWindow);
			bIsSULeft = CSSharedFunctions.CC_IsSULeft(oTopWindow);
			bIsSURight = CSSharedFunctions.CC_IsSURight(oTopWindow);
			bIsSULeftandRight = CSSharedFunctions.CC_IsSULeftandRight(oTopWindow);
			bIsSUCenter = CSSharedFunctions.CC_IsSUCenter(oTopWindow);
			bIsSUTop = CSSharedFunctions.CC_IsSUTop(oTopWindow);
			bIsSUBottom = CSSharedFunctions.CC_IsSUBottom(oTopWindow);
			bIsSULeftCenter = CSSharedFunctions.CC_IsSULeftCenter(oTopWindow);
			bIsSURightCenter = CSSharedFunctions.CC_IsSURightCenter(oTopWindow);
			bIsNewKDoorPanels = CSSharedFunctions.CC_IsNewKDoorPanels(oTopWindow);
			// The field value is width plus height, not area. A 30 by 60 unit gives 90, and every
			// per-unit window rate below multiplies that value.
			dblUnitWin = oWindow.Width;
			dblUnitHeight = oWindow.Height;
			dblTotalSubUnitWin = 0;
			dblTotalSubUnitHgt = 0;
			dblDoorSidelite2Field = 0;
			dblMullGlassField = 0;
			dblFiberglassDoorAdder = 0;
			StrColorSashFB = "";
			// The SDLT marker set here decides which stain lookup the fiberglass stained door
			// panel override uses further down.
			if (strUnitSashMaterial == "Fiberglass")
			{
				if (strUnitHingeField == "SDLT")
				{
					StrColorSashFB = "SDLT";
				}
				else if (dblHowManyPanelsWide == Conversions.ToDouble("1"))
				{
					StrColorSashFB = "SDOOR";
				}
				else if (dblHowManyPanelsWide == Conversions.ToDouble("2"))
				{
					StrColorSashFB = "DDOOR";
				}
			}
			// Passed unchanged as the last argument to every pricing lookup in this method.
			int varControlParameter = 7;
			dblFieldArea = 0;
			dblFieldArea = dblUnitWin + dblUnitHeight;
			// Stays 0 when the unit has no parent windowset or the layout question is missing.
			// Door frame pricing then matches none of its panel-count branches and adds nothing.
			if (oWindow.ParentWindowset != null && oWindow.ParentWindowset.LayoutQuestions["Number of Panels Wide"] != null) {
				dblHowManyPanelsWide = oWindow.ParentWindowset.LayoutQuestions["Number of Panels Wide"].CurrentFloatValue;
			}
			string strOutsideCol = "-";
			string strInsideColFr = "-";
			string strInsideColSh = "-";
			string strEffectiveCol;
			strEffectiveCol = "";
			// Runs only when at least one finish is "Colored Prefinish". Otherwise strOutsideCol
			// stays "-" and no white multiplier is applied at the end.
			if ((strColor == "Colored Prefinish") | (strColorFrame == "Colored Prefinish") | (strColorSash == "Colored Prefinish"))
			{
				// A frame or sash color counts only when that part's own finish is the colored
				// prefinish. Bright White and Ultra Pure White both count as white.
				if ((strFrameColor != "") & (strColorFrame == "Colored Prefinish"))
				{
					strEffectiveCol = strFrameColor;
					if ((strEffectiveCol == "Bright White") | (strEffectiveCol == "Ultra Pure White"))
					{
						strInsideColFr = "white";
					}
				}
				if ((strSashColor != "") & (strColorSash == "Colored Prefinish"))
				{
					strEffectiveCol = strSashColor;
					if ((strEffectiveCol == "Bright White") | (strEffectiveCol == "Ultra Pure White"))
					{
						strInsideColSh = "white";
					}
				}
				if (strInteriorColor != "")
				{
					strEffectiveCol = strInteriorColor;
					if ((strEffectiveCol == "Bright White") | (strEffectiveCol == "Ultra Pure White"))
					{
						strOutsideCol = "white";
					}
				}
				// Here & binds tighter than |, so the test reads as (a direct-set flag and a
				// radius head) or the casement-awning direct-set flag. Those units take their
				// white test from the frame color.
				if ((bIsVistaLuxeDirectSet | bIsDirectSet) & bIsRadiusHead | bIsVistaLuxeCasementAwningDirectSet)
				{
					strEffectiveCol = strFrameColor;
					if ((strEffectiveCol == "Bright White") | (strEffectiveCol == "Ultra Pure White"))
					{
						strOutsideCol = "white";
					}
				}
				// These three steps spread white across all parts. If any of frame, sash or
				// interior is white, strOutsideCol ends as "white"; for example, a white frame
				// with a non-white sash and interior sets it at the last step. Only strOutsideCol
				// is used after this block.
				if (strInsideColFr == "white" & strInsideColSh == "white")
				{
					strOutsideCol = "white";
				}
				if (strOutsideCol == "white")
				{
					strInsideColFr = "white";
					strInsideColSh = "white";
				}
				if (strInsideColFr == "white" | strInsideColSh == "white")
				{
					strOutsideCol = "white";
				}
			}


			// Looked up for every unit, keyed on "-" when nothing is white, but applied only at
			// the end when strOutsideCol is "white".
			dblApplySpecialMullGlassDiscount = oWindow.LookupPricingAttr(strFrameMaterial, "1766", strOutsideCol, "-", varControlParameter);
			// bBig and bSmall exclude each other within a matched family. For a type that matches
			// none of the families both stay false, so neither the oversize multiplier nor the
			// flat rate applies.
			bool bSmall;
			bool bBig;
			bBig = false;
			bSmall = false;

			// Casement-style and direct-set units count as big past 36 wide or 84 high. A 36 by 84
			// casement is small, while a 37 by 60 one is big.
			if ((bIsCasement) | (bIsCasementBay) | (bIsCasementBow) | (bIsFrenchCasement) | (bIsInswingCasement) | (bIsInswingFrenchCasement) | (bIsTiltTurn) | (bIsDirectSet) | (bIsVistaLuxeDirectSet) | (bIsVistaLuxeCasementAwningDirectSet))
			{
				if (dblUnitWin > 36 | dblUnitHeight > 84)
				{
					bBig = true;
				}
				if (dblUnitWin <= 36 & dblUnitHeight <= 84)
				{
					bSmall = true;
				}
			}
			else if (bIsAwning)
			{
				if (dblUnitWin > 48 | dblUnitHeight > 48)
				{
					bBig = true;
				}
				if (dblUnitWin <= 48 & dblUnitHeight <= 48)
				{
					bSmall = true;
				}
			}
			else if (bIsCasementTransomPicture | bIsSlidingDoorTransom | bIsSwingingDoorTransom | bIsDoubleSingleHungStudio | bIsDoubleSingleHungTransom)
			{
				// Transom and studio units share the 101.5 by 80.5 limits.
				if (dblUnitWin > 101.5 | dblUnitHeight > 80.5)
				{
					bBig = true;
				}
				if (dblUnitWin <= 101.5 & dblUnitHeight <= 80.5)
				{
					bSmall = true;
				}
			}
			else if (bIsDoubleHung | bIsSingleHung | bIsSashKit | bIsPocketWindow | bIsDoubleHungBay | bIsSingleHungBay)
			{
				if (dblUnitWin > 45.5 | dblUnitHeight > 80.5)
				{
					bBig = true;
				}
				if (dblUnitWin <= 45.5 & dblUnitHeight <= 80.5)
				{
					bSmall = true;
				}
			}
			else if (bIsSingleSliding | bIsDoubleSliding | bIsDoubleSlider)
			{
				// Sliding width limits grow with panel count (95.5, 119.5, 167.5), while the
				// height limit stays at 71.5.
				if (dblUnitWin > 95.5 | dblUnitHeight > 71.5)
				{
					bBig = true;
				}
				if (dblUnitWin <= 95.5 & dblUnitHeight <= 71.5)
				{
					bSmall = true;
				}
			}
			else if (bIsTripleSliding | bIsTripleSlider)
			{
				if (dblUnitWin > 119.5 | dblUnitHeight > 71.5)
				{
					bBig = true;
				}
				if (dblUnitWin <= 119.5 & dblUnitHeight <= 71.5)
				{
					bSmall = true;
				}
			}
			else if (bIsQuadSliding)
			{
				if (dblUnitWin > 167.5 | dblUnitHeight > 71.5)
				{
					bBig = true;
				}
				if (dblUnitWin <= 167.5 & dblUnitHeight <= 71.5)
				{
					bSmall = true;
				}

			}
			if (bIsWindow)
			{
				// One rate set covers the whole unit when the frame and sash finishes match.
				// Direct-set and sash-kit units also take this path whatever their finishes.
				if (strColorFrame == strColorSash | bIsDirectSet | bIsVistaLuxeDirectSet | bIsVistaLuxeCasementAwningDirectSet | bIsSashKit)
				{
					// Overwrites the interior finish answer read earlier, so from here strColor is
					// the rate key. Sash kits key on the sash finish; all other units on this path
					// key on the frame finish.
					strColor = strColorFrame;
					if (bIsSashKit)
					{
						strColor = strColorSash;
					}
					dblDirectSetPrice = oWindow.LookupPricingAttr(strColor, "1766", "Separate", "-", varControlParameter);
					dblOversizeAdder = oWindow.LookupPricingAttr(strColor, "1766", "Oversized", "-", varControlParameter);
					dblDirectSetAdder = oWindow.LookupPricingAttr(strColor, "1766", "Direct Set", "-", varControlParameter);
					dblShapeAdder = oWindow.LookupPricingAttr(strColor, "1766", "Shape", "-", varControlParameter);
					dblFrameAdderPrice = oWindow.LookupPricingAttr(strColor, "1766", "-", "-", varControlParameter);
					// Example: a field of 90 with a base rate of 2 gives 180. A big rectangle then
					// takes the oversize multiplier, while any non-rectangle takes the shape
					// multiplier whatever its size; no unit takes both.
					dblUnitPrice = dblFieldArea * dblFrameAdderPrice;
					if (bBig & bIsRectangle)
					{
						dblUnitPrice *= dblOversizeAdder;
					}
					else if (!bIsRectangle)
					{
						dblUnitPrice *= dblShapeAdder;
					}
					if (bIsDirectSet | bIsVistaLuxeDirectSet | bIsVistaLuxeCasementAwningDirectSet)
					{
						dblUnitPrice *= dblDirectSetAdder;
					}
					// Sash kits are scaled by the "Separate" rate. Complete units and SUAll kits
					// take it in full, and every other kit gets half of the scaled price.
					if (bIsSashKit)
					{
						if (bIsCompleteUnit | bIsSUAll)
						{
							dblUnitPrice *= dblDirectSetPrice;
						}
						else
						{
							dblUnitPrice = (dblUnitPrice * dblDirectSetPrice) / 2;
						}
					}
					// A small unit in Primed Latex discards everything computed above and takes
					// the flat rate alone.
					if (strColor == "Primed Latex" & bSmall)
					{
						dblUnitPrice = oWindow.LookupPricingAttr(strColor, "1766", "Flat Rate", "-", varControlParameter);
					}
				}
				else if (strColorFrame != strColorSash)
				{
					// Split finishes price frame and sash separately. Each part is scaled by its
					// own "Separate" rate before the oversize or shape multiplier is applied.
					dblDirectSetPrice = oWindow.LookupPricingAttr(strColorFrame, "1766", "Separate", "-", varControlParameter);
					dblOversizeAdder = oWindow.LookupPricingAttr(strColorFrame, "1766", "Oversized", "-", varControlParameter);
					dblDirectSetAdder = oWindow.LookupPricingAttr(strColorFrame, "1766", "Direct Set", "-", varControlParameter);
					dblShapeAdder = oWindow.LookupPricingAttr(strColorFrame, "1766", "Shape", "-", varControlParameter);
					dblFrameAdderPrice = oWindow.LookupPricingAttr(strColorFrame, "1766", "-", "-", varControlParameter);
					// Example: a field of 90, a frame rate of 2 and a Separate rate of 1.5 give a
					// frame adder of 270 before any size multiplier.
					dblColorAdderFrame = dblFieldArea * dblFrameAdderPrice * dblDirectSetPrice;
					if (bBig & bIsRectangle)
					{
						dblColorAdderFrame *= dblOversizeAdder;
					}
					else if (!bIsRectangle)
					{
						dblColorAdderFrame *= dblShapeAdder;
					}
					// Direct-set units get no sash adder, so it stays 0 and they pay the frame
					// adder only.
					if (!(bIsDirectSet | bIsVistaLuxeDirectSet | bIsVistaLuxeCasementAwningDirectSet))
					{
						dblDirectSetPrice = oWindow.LookupPricingAttr(strColorSash, "1766", "Separate", "-", varControlParameter);
						dblOversizeAdder = oWindow.LookupPricingAttr(strColorSash, "1766", "Oversized", "-", varControlParameter);
						dblDirectSetAdder = oWindow.LookupPricingAttr(strColorSash, "1766", "Direct Set", "-", varControlParameter);
						dblShapeAdder = oWindow.LookupPricingAttr(strColorSash, "1766", "Shape", "-", varControlParameter);
						dblFrameAdderPrice = oWindow.LookupPricingAttr(strColorSash, "1766", "-", "-", varControlParameter);
						dblColorAdderSash = dblFieldArea * dblFrameAdderPrice * dblDirectSetPrice;
						if (bBig & bIsRectangle)
						{
							dblColorAdderSash *= dblOversizeAdder;
						}
						else if (!bIsRectangle)
						{
							dblColorAdderSash *= dblShapeAdder;
						}
					}
					// Scope decides which parts are charged. A loose frame pays the frame adder
					// and any other scope except loose sash pays both. A loose sash pays the sash
					// adder, halved for the listed partial SU scopes; SUAll and SULeftandRight pay
					// it in full.
					if (bIsLooseFrame)
					{
						dblUnitPrice = dblColorAdderFrame;
					}
					else if (bIsLooseSash)
					{
						if (bIsSUBottom | bIsSUCenter | bIsSULeft | bIsSULeftCenter | bIsSURight | bIsSURightCenter | bIsSUTop)
						{
							dblUnitPrice = dblColorAdderSash / 2;
						}
						else
						{
							dblUnitPrice = dblColorAdderSash;
						}
					}
					else
					{
						dblUnitPrice = dblColorAdderFrame + dblColorAdderSash;
					}
				}
			}
			else if (bIsDoor)
			{
				// This door adder is added to both the frame result and the panel result. A
				// complete unit priced in both branches therefore includes it twice, unless the
				// stain override replaces the panel price.
				dblDoorSidelite1Field = oWindow.LookupPricingAttr(strFrameMaterial, "1767", "DoorAdder", "-", varControlParameter);
				dblMullGlassField = dblUnitWin + dblUnitHeight;
				// The panel field sums width plus height over the panels: two 36 by 80 panels give
				// 116 each, 232 in all. A loose sash counts only the panels marked as included
				// sash, and other scopes leave the field at 0.
				if (bIsCompleteUnit)
				{
					foreach (WeltaRia.AWindow oSubUnit in (ArrayList)oWindow.SubUnits.GetByType(SubUnitTypes.Panel))
					{
						dblTotalSubUnitWin = oSubUnit.Width;
						dblTotalSubUnitHgt = oSubUnit.Height;
						dblFiberglassDoorAdder += dblTotalSubUnitWin + dblTotalSubUnitHgt;
					}
				}
				else if (bIsLooseSash)
				{
					foreach (WeltaRia.AWindow oSubWindow in (ArrayList)oWindow.SubUnits.GetByType(SubUnitTypes.Panel))
					{
						if (CSSharedFunctions.CC_IsSubUnitIncludedSash((Window)oSubWindow))
						{
							dblTotalSubUnitWin = oSubWindow.Width;
							dblTotalSubUnitHgt = oSubWindow.Height;
							dblFiberglassDoorAdder += dblTotalSubUnitWin + dblTotalSubUnitHgt;
						}
					}
				}
				dblDoorSidelite2Field = dblFiberglassDoorAdder;
				// Frame pricing needs a complete unit or a loose frame and a non-empty frame
				// finish. The rate key follows the panel count, with 4 and above sharing "4wide";
				// a zero or non-whole count adds nothing.
				if ((bIsCompleteUnit | bIsLooseFrame) & !(strColorFrame == ""))
				{
					if (dblHowManyPanelsWide == 1)
					{
						dblSpecialMullGlassPrice = oWindow.LookupPricingAttr(strColorFrame, "1767", "1wide", "-", varControlParameter);
						dblColorAdderMullGlass = dblSpecialMullGlassPrice * dblMullGlassField + dblDoorSidelite1Field;
					}
					else if (dblHowManyPanelsWide == 2)
					{
						dblSpecialMullGlassPrice = oWindow.LookupPricingAttr(strColorFrame, "1767", "2wide", "-", varControlParameter);
						dblColorAdderMullGlass = dblSpecialMullGlassPrice * dblMullGlassField + dblDoorSidelite1Field;
					}
					else if (dblHowManyPanelsWide == 3)
					{
						dblSpecialMullGlassPrice = oWindow.LookupPricingAttr(strColorFrame, "1767", "3wide", "-", varControlParameter);
						dblColorAdderMullGlass = dblSpecialMullGlassPrice * dblMullGlassField + dblDoorSidelite1Field;
					}
					else if (dblHowManyPanelsWide >= 4)
					{
						dblSpecialMullGlassPrice = oWindow.LookupPricingAttr(strColorFrame, "1767", "4wide", "-", varControlParameter);
						dblColorAdderMullGlass = dblSpecialMullGlassPrice * dblMullGlassField + dblDoorSidelite1Field;
					}
				}
				// The panel rate is chosen by panel style first, then by SDLT hinging, and
				// otherwise the generic panel rate is used. Each rate multiplies the summed panel
				// field and adds the door adder.
				if ((bIsCompleteUnit | bIsLooseSash) & !(strColorSash == ""))
				{
					if (strUnitPanelStyle == "Full Lite" | strUnitPanelStyle == "1 Lite Over 1 Lite" | strUnitPanelStyle == "1 Lite Over 1 Lite Over 1 Lite" | strUnitPanelStyle == "1 Lite Over 1 Lite Over 1 Lite Over 1 Lite")
					{
						dblDoublehungDoorPricing = oWindow.LookupPricingAttr(strColorSash, "1767", "Full", "-", varControlParameter);
						dblDoorPanelPrice = dblDoublehungDoorPricing * dblDoorSidelite2Field + dblDoorSidelite1Field;
					}
					else if (strUnitHingeField == "SDLT")
					{
						dblCasementDoorPricing = oWindow.LookupPricingAttr(strColorSash, "1767", "SDLT", "-", varControlParameter);
						dblDoorPanelPrice = dblCasementDoorPricing * dblDoorSidelite2Field + dblDoorSidelite1Field;
					}
					else
					{
						dblSlidingDoorPricing = oWindow.LookupPricingAttr(strColorSash, "1767", "Panel", "-", varControlParameter);
						dblDoorPanelPrice = dblSlidingDoorPricing * dblDoorSidelite2Field + dblDoorSidelite1Field;
					}
					// With the new-K-door-panels flag, a fiberglass sash and a stained finish, the
					// panel price is replaced by a stain price divided by the top window's
					// discount value. The SDLT marker picks the sliding stain key, and more than
					// one panel multiplies by the count, so 2 panels wide doubles it.
					if (bIsNewKDoorPanels & strUnitSashMaterial == "Fiberglass" & strColorSash == "Stained")
					{
						if ((bIsCompleteUnit | bIsLooseSash) & !(StrColorSashFB == "SDLT"))
						{
							dblCasemenMiscUpTOutch = oWindow.LookupPricingAttr("Panel Stain", "637", "-", "-", varControlParameter);
							dblDoublehungMiscMedPriceCode = oTopWindow.LookupPricingAttr("Discount", "635", "-", "-", varControlParameter);
							dblDoorPanelPrice = dblCasemenMiscUpTOutch / dblDoublehungMiscMedPriceCode;
						}
						else if ((bIsCompleteUnit | bIsLooseSash) & StrColorSashFB == "SDLT")
						{
							dblSlidingMiscMedPriceCode = oWindow.LookupPricingAttr("SL Panel Stain", "637", "-", "-", varControlParameter);
							dblSlidingMiscMedMedPriceCode = oTopWindow.LookupPricingAttr("Discount", "635", "-", "-", varControlParameter);
							dblDoorPanelPrice = dblSlidingMiscMedPriceCode / dblSlidingMiscMedMedPriceCode;
						}
						if (dblHowManyPanelsWide > 1)
						{
							dblDoorPanelPrice = dblDoorPanelPrice * dblHowManyPanelsWide;
						}
					}
				}
				// Either part may be 0 when its conditions were not met.
				dblUnitPrice = dblColorAdderMullGlass + dblDoorPanelPrice;
			}

			// Applies the multiplier read at the white lookup, only when the color logic marked
			// the unit white.
			if (strOutsideCol == "white")
			{
				dblUnitPrice = dblUnitPrice * dblApplySpecialMullGlassDiscount;
			}

			// Rounds through the shared helper in its nearest direction with precision argument 1,
			// then returns the float.
			dblUnitPrice = SharedLibrary.MathHelpers.Round(dblUnitPrice, 1, TormeVex.GeneralMath.RoundDirection.Nearest);
			return (float)dblUnitPrice;
		}
    }
}
