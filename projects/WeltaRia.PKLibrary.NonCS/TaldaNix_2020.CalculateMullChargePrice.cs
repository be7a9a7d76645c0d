/*
 * Prices one mull of a window unit for one direction, "Horizontal" or "Vertical", and returns the
 * amount as a float. It first turns the unit's windows and the mull's selected option into flags.
 * It then scans the windows on the two sides that match the direction (top and bottom for a
 * horizontal mull, left and right for a vertical one) to raise product, colour and door flags and
 * to choose a mull type name. That name keys an attribute price, and length-based dimension,
 * steel, 4500 item and Exofol prices are worked out next. A chain of later steps then adjusts or
 * replaces the running result (mulled panel questions, vinyl and non-vinyl totals, Forgent, FSC,
 * corner, Vivante, Glastra band tables and the no-filler multiplier), so their order decides which
 * rule wins. Every lookup uses the fixed price level 7, and a call whose direction does not match
 * the mull's orientation skips the side scans and works with zero lengths.
 */
namespace WeltaRia.PKLibrary
{
	using System;
	using System.Collections;
	using System.Collections.Generic;

	public partial class TaldaNix_2020 : VSAPKLibrary
	{
		//
		// CalculateMullChargePrice() - Calculates the price of a single mull in the given
		// pricing direction ("Horizontal" or "Vertical").
		//
		private float CalculateMullChargePrice(WeltaRia.VSACommon oCommon, WeltaRia.Mull oMull, string strWhichWay)
		{
			// Shared return code passed by ref to every LookupPricingDim call below. Each
			// dimension lookup may overwrite it, and no price step here branches on its value.
			WeltaRia.Data.PricingReturnCodes htReturnCode = default;
			// Walks oCommon.Windows after a cast to ArrayList, so the whole unit is scanned
			// through the non-generic IEnumerator and each Current is cast to Window.
			IEnumerator hoWindows;
			// Enumerator over the mull's left windows for the boxed corner search.
			// List<T>.Enumerator is a struct, so MoveNext and Current are called on this local
			// directly.
			List<WeltaRia.IMulled>.Enumerator hoWindows2;

			// Enumerator over the mull's left windows for the mitered corner search, with the same
			// struct enumerator use as the boxed corner one.
			List<WeltaRia.IMulled>.Enumerator hoWindows4;

			// Enumerator over the windows above the mull; it is only started on a horizontal call
			// for a horizontal mull.
			List<WeltaRia.IMulled>.Enumerator hoWindows9;

			// Enumerator over the windows below the mull; it is only started on a horizontal call
			// for a horizontal mull.
			List<WeltaRia.IMulled>.Enumerator hoWindows11;

			// Enumerator over the windows left of the mull; it is only started on a vertical call
			// for a vertical mull.
			List<WeltaRia.IMulled>.Enumerator hoWindows12;

			// Enumerator over the windows right of the mull; it is only started on a vertical call
			// for a vertical mull.
			List<WeltaRia.IMulled>.Enumerator hoWindows13;

			// mull option flags
			bool blnStdMull = false, blnStdStruct = false, blnSpreadMull = false, blnMullKit = false, blnReinforcedMull = false, blnFlushMull = false, blnFixed1078 = false, blnF1078 = false, blnV707 = false;
			// Flags for the 4500 family option names. They are filled by the second pass over the
			// selected option's backend name and drive the factory and field item choices in the
			// 4500 pricing branch.
			bool blnIntegralMull = false, blnHConnector = false, blnExpansionJoint = false, blnStructMull = false, blnIntegralReinforced = false, blnFlush = false, blnV707Struct = false;
			// blnFactoryMull and blnFieldMull come from the mull's MullType, so a mull of any
			// other type leaves both false. blnMulledPanel comes from the unit-wide model scan and
			// gates the include questions near the end.
			bool blnFactoryMull = false, blnFieldMull = false, blnMulledPanel = false;
			// Corner flags. They can only be raised when the option is "Boxed Corner" or "Mitered
			// Corner" and a left window answers the matching test, and at most one of them is set
			// per call because each search breaks at its first hit.
			bool blnBoxedCornerMull = false, blnBoxedCornerPost = false, blnMiteredCornerWithoutPost = false, blnMiteredCornerWithPost = false;

			// shared product flags
			bool blnVinylType = true, blnVinyl = false, blnVivante = false, blnLatitude = false, blnWindquest = false, blnForgent = false, blnGlastraExt = false, blnGlastraWood = false;
			// FSC sliding door and transom flags plus the FSC colour rules. Once raised they stay
			// raised for the rest of the call, and the colour flags feed both the vertical FSC
			// mull type and the 4500 field mull item names.
			bool blnFSCBox = false, blnFSCBoxTransom = false, bFSCBaseWhite = false, bFSCExtIntColor = false, bFSCExtNoneColor = false;
			// bln4500 marks a 4500 window on any scanned side. bOW3F5 is raised alongside it, and
			// blnInteg records that some side window reported the 4500 integral mull charge.
			bool bln4500 = false, bOW3F = false, bOW3F5 = false, bDoubleWGA = false, bGSD19D850 = false, blnInteg = false;
			// Awning, multi-wide formula and special geo stat flags. blnSpecialGeoStat and
			// blnMultiWidePricingFormula are raised only by the vertical scans.
			bool blnStdAwnMull = false, blnStdAwnMullTop = false, blnStdAwnMullBottom = false, blnMultiWidePricingFormula = false, blnSpecialGeoStat = false, blnSpecialGeoStatR = false;

			// top / bottom window flags
			bool blnCasementTop = false, blnCasementBottom = false, blnAwningTop = false, blnAwningBottom = false, blnDHTop = false, blnDHBottom = false;
			// Door, Magnum, inswing casement and radius flags per horizontal side. These stay
			// false on a vertical call, because only the top and bottom scans set them.
			bool blnDoorTop = false, blnDoorBottom = false, blnMagnumTop = false, blnMagnumBottom = false, blnInswingTop = false, blnInswingBottom = false;
			// Swinging transom, pocket window and direct set flags per horizontal side. The
			// DirectSet pairings compare a top flag with the matching bottom flag.
			bool blnSwingTransomTop = false, blnSwingTransomBottom = false, blnPocketTop = false, blnPocketBottom = false, blnDirSetTop = false, blnDirSetBottom = false;
			// Radius, hung transom (sawtooth) and casement-awning transom flags per horizontal
			// side.
			bool blnRadiusTop = false, blnRadiusBottom = false, blnSawtoothTop = false, blnSawtoothBottom = false, blnTCTop = false, blnTCBottom = false;
			// Multi-wide casement pricing, first-of-multi-wide and standard awning height flags
			// per horizontal side. The casement and blank-type branches of the horizontal chain
			// read them.
			bool blnMultiWideTop = false, blnMultiWideBottom = false, blnFirstMultiWideTop = false, blnFirstMultiWideBottom = false, blnStdAwnHeightTop = false, blnStdAwnHeightBottom = false;
			// Exofol colour flags per horizontal side (exterior "E", interior "I"), plus VistaLuxe
			// and Vivante side flags for the horizontal pairings.
			bool bDGETop = false, bDGEBottom = false, bDGITop = false, bDGIBottom = false, blnVLTop = false, blnVLBottom = false, blnVivanteTop = false, blnVivanteBottom = false;
			// Ultra tilt-turn, casement-awning picture and sash set flags for the horizontal
			// sides. The picture flag is tracked only for the top side.
			bool blnUltraTTTop = false, blnUltraTTBottom = false, blnPicAwTop = false, blnSashSetTop = false, blnSashSetBottom = false;

			// left / right window flags
			bool blnCasementLeft = false, blnCasementRight = false, blnDHLeft = false, blnDHRight = false, blnDoorLeft = false, blnDoorRight = false;
			// Magnum, inswing and swinging transom flags per vertical side. Magnum here is also
			// raised by OW Classic windows, which the horizontal scan does not test.
			bool blnMagnumLeft = false, blnMagnumRight = false, blnInswingLeft = false, blnInswingRight = false, blnSwingTransomLeft = false, blnSwingTransomRight = false;
			// Pocket, direct set and radius flags per vertical side, read by the vertical mull
			// type chain.
			bool blnPocketLeft = false, blnPocketRight = false, blnDirSetLeft = false, blnDirSetRight = false, blnRadiusLeft = false, blnRadiusRight = false;
			// Hung transom, casement-awning transom and multi-wide flags per vertical side.
			bool blnSawtoothLeft = false, blnSawtoothRight = false, blnTCLeft = false, blnTCRight = false, blnMultiWideLeft = false, blnMultiWideRight = false;
			// Door detail flags for the vertical sides: panel thickness (1 3/4" or 2 1/4"), clad
			// profile and outswing operation. They decide DoorFrameThickness and whether a door
			// mull is charged at all.
			bool blnLeftDoor134 = false, blnRightDoor134 = false, blnLeftDoor214 = false, blnRightDoor214 = false, blnCladLeft = false, blnCladRight = false, blnLeftOutswing = false, blnRightOutswing = false;
			// blnDHCheck marks a double or single hung window on that side and, together with the
			// sawtooth flags, triggers the added "DH" charge. The DGE and DGI flags mark exterior
			// and interior Exofol colours.
			bool blnDHCheckLeft = false, blnDHCheckRight = false, bDGELeft = false, bDGERight = false, bDGILeft = false, bDGIRight = false;
			// VistaLuxe, Vivante and Ultra tilt-turn flags per vertical side, used by the pairings
			// at the top of the vertical chain.
			bool blnVLLeft = false, blnVLRight = false, blnVivanteLeft = false, blnVivanteRight = false, blnUltraTTLeft = false, blnUltraTTRight = false;
			// Casement flags for left and right window positions 2 to 4, counted from 1 in list
			// order, so the same position on each side can be paired for DirectSet.
			bool blnCasementLeft2 = false, blnCasementLeft3 = false, blnCasementLeft4 = false, blnCasementRight2 = false, blnCasementRight3 = false, blnCasementRight4 = false;
			// Direct set flags for left and right window positions 2 to 4, matched against the
			// positional casement flags.
			bool blnDirSetLeft2 = false, blnDirSetLeft3 = false, blnDirSetLeft4 = false, blnDirSetRight2 = false, blnDirSetRight3 = false, blnDirSetRight4 = false;
			// Raised when a side holds a window (CC_IsWindow); used only to recognise a window
			// facing a door for the Door2Window type.
			bool blnWindowLeft = false, blnWindowRight = false;
			// Assigned true just before the door rule that may clear it, so it has a value on
			// every path that reads it.
			bool blnDoorMullCharge;

			// mull kit questions
			bool blnIncludeMullKit, blnIncludeSteel, blnIncludeSteelHardware, blnIncludeCasing;
			// Include questions read from the mull's selected option. They are only fetched when
			// the unit is a mulled panel.
			WeltaRia.ExtensibleMullQuestion qIncludeCasing, qIncludeMullKit, qIncludeSteel, qIncludeHardware;

			// Running counts of left and right windows. Each count starts at 0 and is raised
			// before the positional tests, so the first window is position 1.
			int intLeftCount = 0, intRightCount = 0;

			// Fixed price level. Every lookup passes (int)Math.Round(7f), which is 7, so changing
			// this value changes the level for all tables at once.
			float fltPriceLevel = 7f;
			// Price parts start at 0, so any part whose branch is not reached adds nothing to the
			// totals built from them.
			float fltMullPrice = 0f, fltAttrPrice = 0f, fltDimPrice = 0f, fltLengthFt = 0f, fltSteelHardwarePrice = 0f, fltSteelPrice = 0f;
			// fltCornerAngle is set to 0 before the windowset check. The Exofol prices are only
			// filled in the 4500 branch.
			float fltCornerAngle, fltCornerAnglePrice = 0f, fltExtExofolPrice = 0f, fltIntExofolPrice = 0f, fltMPWidth = 0f;
			// Width and height in feet stay 0 unless the call's direction matches the mull's
			// orientation; the box widths are filled during the vertical scans.
			float fltWidthFt = 0f, fltHeightFt = 0f, fltLeftBoxWidth = 0f, fltRightBoxWidth = 0f, fltRightBoxWidth2 = 0f;
			// vivanteMargin multiplies the Vivante casing charge. If no margin lookup happens it
			// stays 0 and the casing adds nothing.
			float vivanteMargin = 0f;
			// fltDHPrice is only set when both vertical sides are hung windows with transoms.
			float fltDHPrice;
			// Steel stiffener formula inputs, all reset just before the formula so nothing carries
			// over between length checks.
			float fltAddAmount, fltDepthMultiplier, fltFactor, fltIncrease, fltMarkup, fltNominalLength, fltUICharge;
			// Each and per-foot prices for the 4500 items, reset to 0 at the start of the 4500
			// branch.
			float fltEachPrice, fltFootPrice;
			// Vivante inputs: the cost multiplier and the mull size in feet.
			float fltCostMultiplier, fltMullWidthFt, fltMullHeightFt;
			// Forgent inputs: the mull size in inches for the band tables and the Forgent mull
			// charge added on top.
			float fltMullWidth, fltMullHeight, fltForgentCharge;
			// Multiplier applied last for the "Spread Mull w/o Filler" option.
			float fltSpreadMultiplier;

			// strMullType starts as a single space, the value that skips the attribute lookup.
			// strPriceCategory starts empty, and with no series match the dimension tables are
			// then keyed by an empty category.
			string strMullType = " ", strPriceCategory = "", strPriceCategoryToUse;
			// The 4500 slot strings; the 4500 branch sets each to "-" first, and only slots
			// changed from "-" are looked up.
			string strMullCategory, strItem, strEachUnit, strFootUnit, strEachItem, strFootItem, strExtExofol, strIntExofol;
			// Ref buffer for GetQuestionCurrentBackEndValue; it is cleared before every read so
			// one question's value does not reach the next call.
			string strValueToUse;

			// Windows from the unit-wide scan, where the model is read from the Unit Type or
			// Replacement Item question.
			WeltaRia.Window oWindow;
			string strModel;
			// The left window checked in the corner searches; its ParentWindowset supplies the
			// corner angle.
			WeltaRia.AWindow oCornerSide;
			WeltaRia.AWindowset oWindowset;

			// Corner Angle and Custom Corner Angle dimensions of the corner windowset; either may
			// be null, and both are checked before use.
			WeltaRia.Dimension dimMullAngle, dimCustomCornerAngle;

			// The side window currently scanned; its answers are read into the strings below
			// before any flag test uses them.
			WeltaRia.Window oSide;
			// Answers read per side window. Each new window overwrites them, so the tests in one
			// pass only see that window's answers.
			string strSashMat, strPanelThickness, strCladProfile, strOperation, strBaseColor, strExtFrameColor, strExtSashColor, strIntFrameColor, strIntSashColor, strIntFinish, strInterior;

			// Steel knee wall information keyed by mull; it supplies a replacement nominal length
			// for the steel stiffener formula.
			Dictionary<WeltaRia.Mull, CSSharedFunctions.MilenixSteelKneeWallMullInfo> steelKneeWallInfo;
			// Sub mull group of the unit's first window; it stays null when the unit has no
			// windows.
			MullHelpers.SubMullGroup subMullGroup;

			// Scans every window in the unit, not only those beside this mull. One window whose
			// model reads "Mull Kit" is enough to make the whole unit a mulled panel, and that
			// later gates the mull kit questions.
			hoWindows = ((ArrayList)oCommon.Windows).GetEnumerator();
			// The unit-wide scan runs on every call, whatever the direction, so the mulled panel
			// flag is known before pricing starts.
			while (hoWindows.MoveNext())
			{
				oWindow = (WeltaRia.Window)hoWindows.Current;
				strValueToUse = "";
				// The model is read from the Unit group's "Unit Type" question for every window
				// first.
				strModel = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Unit", "Unit Type", true, ref strValueToUse);
				// Field service windows carry their model under "Replacement Item" rather than
				// "Unit Type", so the second read replaces the first for them.
				if (CSSharedFunctions.CC_IsFieldService(oWindow))
				{
					strValueToUse = "";
					strModel = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Unit", "Replacement Item", true, ref strValueToUse);
				}
				// The comparison is the C# string ==, an exact, case-sensitive match against "Mull
				// Kit". blnMulledPanel is only ever set to true here, so one match is enough.
				if (strModel == "Mull Kit")
				{
					blnMulledPanel = true;
				}
			}
			//Mull options
			//
			oWindowset = null;
			// Selected mull option backend names are matched exactly. A name that matches none of
			// these leaves every option flag false, and the mull is then priced only through
			// whichever product branches need no option flag.
			if (oMull.SelectedMullOption != null)
			{
				// Only the first matching name in this chain sets a flag. Each comparison is exact
				// and case-sensitive.
				if (oMull.SelectedMullOption.BackendName == "Standard Mull")
				{
					blnStdMull = true;
				}
				else if (oMull.SelectedMullOption.BackendName == "Steel Stiffener")
				{
					blnStdStruct = true;
				}
				else if (oMull.SelectedMullOption.BackendName == "Spread Mull" | oMull.SelectedMullOption.BackendName == "Spread Mull w/o Filler")
				{
					blnSpreadMull = true;
				}
				else if (oMull.SelectedMullOption.BackendName == "Structural Mull Kit")
				{
					// "Structural Mull Kit", "Reinforced Mull Kit" and "Mull Kit" all set the same
					// flag, so these three options price alike in this method.
					blnMullKit = true;
				}
				else if (oMull.SelectedMullOption.BackendName == "Reinforced Mull Kit")
				{
					blnMullKit = true;
				}
				else if (oMull.SelectedMullOption.BackendName == "Mull Kit")
				{
					blnMullKit = true;
				}
				else if (oMull.SelectedMullOption.BackendName == "Reinforced Mull")
				{
					// blnReinforcedMull feeds the Latitude table 71, the Windquest table 65, the
					// Vivante "Impact" row and the profile width step.
					blnReinforcedMull = true;
				}
				else if (oMull.SelectedMullOption.BackendName == "Flush Mull")
				{
					// "Flush Mull" also matches the second pass below, so it raises blnFushMull
					// here and blnFlush there.
					blnFlushMull = true;
				}
				else if (oMull.SelectedMullOption.BackendName == "Narrow (Mull Post)")
				{
					// blnFixed1078 lets a Forgent mull into the Window or ForgentShapeMull types
					// and makes a Forgent mull fall back to the attribute price.
					blnFixed1078 = true;
				}
				else if (oMull.SelectedMullOption.BackendName == "Reinforced 1/2\" Mull")
				{
					// blnF1078 selects the reinforced Forgent band tables near the end, and also
					// sends a Forgent mull to the attribute price first.
					blnF1078 = true;
				}
				else if (oMull.SelectedMullOption.BackendName == "Impact" | oMull.SelectedMullOption.BackendName == "V707")
				{
					// blnV707 selects the Forgent V707 band tables near the end; both "Impact" and
					// "V707" map to it.
					blnV707 = true;
				}
				else if (oMull.SelectedMullOption.BackendName == "Boxed Corner")
				{
					// For a boxed corner only the left side is searched. The first window that
					// answers as a boxed corner mull or post wins, and its windowset supplies the
					// corner angle below.
					hoWindows2 = ((List<IMulled>)oMull.LeftWindows).GetEnumerator();
					// MoveNext returns false at once for an empty left list, leaving both boxed
					// corner flags false and oWindowset null.
					while (hoWindows2.MoveNext())
					{
						oCornerSide = (AWindow)hoWindows2.Current;
						// The mull test runs before the post test, so a window that passes both is
						// recorded as a boxed corner mull.
						if (CSSharedFunctions.CC_IsBoxedCornerMull((Window)oCornerSide))
						{
							blnBoxedCornerMull = true;
							oWindowset = oCornerSide.ParentWindowset;
							break;
						}
						// Reached only when the window failed the mull test; a post match also
						// breaks the loop.
						if (CSSharedFunctions.CC_IsBoxedCornerPost((Window)oCornerSide))
						{
							blnBoxedCornerPost = true;
							oWindowset = oCornerSide.ParentWindowset;
							break;
						}
					}
				}
				else if (oMull.SelectedMullOption.BackendName == "Mitered Corner")
				{
					// Mitered corners follow the same first-match rule as boxed corners: left side
					// only, and the loop stops at the first hit.
					hoWindows4 = ((List<IMulled>)oMull.LeftWindows).GetEnumerator();
					while (hoWindows4.MoveNext())
					{
						oCornerSide = (AWindow)hoWindows4.Current;
						// The without-post test runs before the with-post test, so a window
						// passing both counts as without post.
						if (CSSharedFunctions.CC_IsMiteredCornerWithoutPost((Window)oCornerSide))
						{
							blnMiteredCornerWithoutPost = true;
							oWindowset = oCornerSide.ParentWindowset;
							break;
						}
						if (CSSharedFunctions.CC_IsMiteredCornerWithPost((Window)oCornerSide))
						{
							blnMiteredCornerWithPost = true;
							oWindowset = oCornerSide.ParentWindowset;
							break;
						}
					}
				}
			}

			// Stays 0 when no corner window was found. At the corner surcharge step 0 is not 90,
			// so a corner mull with no angle read still gets the surcharge.
			fltCornerAngle = 0f;
			// oWindowset is set only by the corner searches; every other option skips the angle
			// read.
			if (oWindowset != null)
			{
				// Both dimensions are fetched by name from the windowset's Dimensions collection,
				// and each result is checked for null before its value is read.
				dimMullAngle = oWindowset.Dimensions["Corner Angle"];
				dimCustomCornerAngle = oWindowset.Dimensions["Custom Corner Angle"];

				// With no Corner Angle dimension or no current answer, the angle stays 0.
				if (dimMullAngle != null && dimMullAngle.CurrentAnswer != null)
				{
					// A negative Corner Angle value marks a custom angle. The custom dimension is
					// then used only while it is visible; otherwise the angle stays 0.
					if (!(dimMullAngle.Value < 0f))
					{
						// An angle of 0 or more is taken as it stands; for example, a Corner Angle
						// of 135 gives 135.
						fltCornerAngle = dimMullAngle.Value;
					}
					else if (dimCustomCornerAngle != null && dimCustomCornerAngle.Visible)
					{
						// A custom corner angle of, say, 22.5 is used only when that dimension is
						// visible; a hidden one leaves the angle at 0.
						fltCornerAngle = dimCustomCornerAngle.Value;
					}
				}
			}

			// This is a second pass over the same option name, setting the 4500 family flags.
			// "Flush Mull" therefore sets both blnFlushMull above and blnFlush here.
			if (oMull.SelectedMullOption != null)
			{
				// Names from the first chain do not match here except "Flush Mull", so a mull
				// usually raises flags from only one of the two passes.
				if (oMull.SelectedMullOption.BackendName == "Integral Mull")
				{
					blnIntegralMull = true;
				}
				else if (oMull.SelectedMullOption.BackendName == "H Connector")
				{
					blnHConnector = true;
				}
				else if (oMull.SelectedMullOption.BackendName == "Expansion Joint")
				{
					blnExpansionJoint = true;
				}
				else if (oMull.SelectedMullOption.BackendName == "Structural Mull")
				{
					blnStructMull = true;
				}
				else if (oMull.SelectedMullOption.BackendName == "Integral Mull - Reinforced")
				{
					// "Integral Mull - Reinforced" becomes an each and a per-foot item in the 4500
					// factory mull pricing.
					blnIntegralReinforced = true;
				}
				else if (oMull.SelectedMullOption.BackendName == "Flush Mull")
				{
					blnFlush = true;
				}
				else if (oMull.SelectedMullOption.BackendName == "V707 Structural Mull")
				{
					// "V707 Structural Mull" is separate from the first pass's "V707", and it
					// feeds only the 4500 item lists.
					blnV707Struct = true;
				}
			}

			// Exactly MullTypes.Factory; any other type leaves the flag false.
			if (oMull.MullType == MullTypes.Factory)
			{
				blnFactoryMull = true;
			}

			// fltMPWidth is the mull profile width fed to the dimension lookups. It is only filled
			// for spread, steel stiffener, kit and reinforced options; for every other option it
			// stays 0, which matters to the Windquest kit branch.
			if (blnSpreadMull | blnStdStruct | blnMullKit | blnReinforcedMull)
			{
				// A vertical mull's profile width is its Width and a horizontal mull's is its
				// Height. For example, a vertical mull 3.5 wide and 60 high gives 3.5.
				if (strWhichWay == "Vertical")
				{
					fltMPWidth = oMull.Width;
				}
				else
				{
					fltMPWidth = oMull.Height;
				}
			}

			// Exactly MullTypes.Field; a mull can therefore be factory, field or neither, and
			// neither is priced by the 4500 branch with all slots "-".
			if (oMull.MullType == MullTypes.Field)
			{
				blnFieldMull = true;
			}

			// A mull is priced only in the direction matching its own orientation. Called the
			// other way, no mull type is chosen, the width and height in feet stay 0, and the
			// length-based charges come out as zero length.
			if (oMull.MullOrientation == MullOrientations.Horizontal & strWhichWay == "Horizontal")
			{
				// windows above the mull
				hoWindows9 = ((List<IMulled>)oMull.TopWindows).GetEnumerator();
				// MoveNext on an empty top list ends at once, leaving every top flag false.
				while (hoWindows9.MoveNext())
				{
					// Any adjoining window whose WindowType is not Vinyl clears blnVinylType for
					// the whole mull. It is never set back to true, so one non-vinyl side switches
					// the vinyl branches to their Forgent shape or impact variants.
					oSide = (Window)hoWindows9.Current;
					if (oSide.WindowType != WindowTypes.Vinyl)
					{
						blnVinylType = false;
					}
					strValueToUse = "";
					// Each answer comes from a named group and question; the strings hold only
					// this window's answers for the rest of the pass.
					strSashMat = CSSharedFunctions.GetQuestionCurrentBackEndValue(oSide, "Unit", "Sash Material", true, ref strValueToUse);
					strValueToUse = "";
					// The base colour is read only for the FSC white-base rule.
					strBaseColor = CSSharedFunctions.GetQuestionCurrentBackEndValue(oSide, "Species-Finish-Color", "Base Color", true, ref strValueToUse);
					strValueToUse = "";
					strExtFrameColor = CSSharedFunctions.GetQuestionCurrentBackEndValue(oSide, "Species-Finish-Color", "Exterior Film Frame Color", true, ref strValueToUse);
					strValueToUse = "";
					strExtSashColor = CSSharedFunctions.GetQuestionCurrentBackEndValue(oSide, "Species-Finish-Color", "Exterior Film Sash Color", true, ref strValueToUse);
					strValueToUse = "";
					strIntFrameColor = CSSharedFunctions.GetQuestionCurrentBackEndValue(oSide, "Species-Finish-Color", "Interior Film Frame Color", true, ref strValueToUse);
					strValueToUse = "";
					strIntSashColor = CSSharedFunctions.GetQuestionCurrentBackEndValue(oSide, "Species-Finish-Color", "Interior Film Sash Color", true, ref strValueToUse);
					strValueToUse = "";
					strIntFinish = CSSharedFunctions.GetQuestionCurrentBackEndValue(oSide, "Species-Finish-Color", "Interior Finish", true, ref strValueToUse);
					strValueToUse = "";
					// The model is compared with "Glastra" and "Glastra/Wood" for Forgent windows
					// to choose the Glastra band tables.
					strModel = CSSharedFunctions.GetQuestionCurrentBackEndValue(oSide, "Unit", "Model", true, ref strValueToUse);
					strValueToUse = "";
					// The interior frame finish is the key of the Vivante margin lookup.
					strInterior = CSSharedFunctions.GetQuestionCurrentBackEndValue(oSide, "Species-Finish-Color", "Interior Frame Finish", true, ref strValueToUse);
					// blnVivante is only set further down in this loop, so this lookup uses what
					// earlier windows found. The first Vivante window seen gets no margin lookup
					// in its own pass, and the last qualifying window's finish decides
					// vivanteMargin.
					if (blnVivante)
					{
						// The margin row is keyed by this window's interior frame finish in table
						// "1665"; each qualifying window replaces the previous margin.
						vivanteMargin = oCommon.LookupPricingAttr(strInterior, "1665", "-", "-", (int)Math.Round(fltPriceLevel));
					}
					// These product tests are repeated later in the same pass; both copies only
					// set the flag to true, so the result does not change.
					if (CSSharedFunctions.CC_IsLatitude(oSide))
					{
						blnLatitude = true;
					}
					if (CSSharedFunctions.CC_IsWindquest(oSide))
					{
						blnWindquest = true;
					}
					if (CSSharedFunctions.CC_IsForgent(oSide))
					{
						blnForgent = true;
					}
					if (CSSharedFunctions.CC_IsFSCSlidingDoor(oSide))
					{
						blnFSCBox = true;
					}
					if (CSSharedFunctions.CC_IsFSCSlidingDoorTransom(oSide))
					{
						blnFSCBoxTransom = true;
					}
					// & is non-short-circuit, so CC_IsForgent is called even when the model does
					// not match. Only an exact "Glastra/Wood" model sets the wood flag.
					if (CSSharedFunctions.CC_IsForgent(oSide) & strModel == "Glastra/Wood")
					{
						blnGlastraWood = true;
						//Wood Box
					}
					// Both Glastra flags can be raised within one unit if windows of both models
					// sit beside the mull.
					if (CSSharedFunctions.CC_IsForgent(oSide) & strModel == "Glastra")
					{
						blnGlastraExt = true;
						//Extruded Box
					}
					// The 4500 flags are kept off once an FSC sliding door or transom has been
					// seen on an earlier window. A 4500 window scanned before the FSC window still
					// sets them.
					if (CSSharedFunctions.CC_Is4500(oSide) & !(blnFSCBox | blnFSCBoxTransom))
					{
						// only good for these non fsc products
						bln4500 = true;
						// bOW3F5 is raised together with bln4500 and is read only in the integral
						// mull keep test.
						bOW3F5 = true;
						// Exterior film colours from this list on either the frame or the sash
						// mark the top side for an exterior Exofol charge. The list is matched
						// exactly, including "1st Custom Color".
						if (strExtFrameColor == "Bronze" | strExtFrameColor == "Midnight" | strExtFrameColor == "Silver" | strExtFrameColor == "1st Custom Color" | strExtSashColor == "Bronze" | strExtSashColor == "Midnight" | strExtSashColor == "Silver" | strExtSashColor == "1st Custom Color")
						{
							// Any one colour in either the frame or the sash list is enough; for
							// example, a Silver exterior sash with a white frame sets the exterior
							// flag.
							bDGETop = true;
						}
						if (strIntFrameColor == "Bronze" | strIntFrameColor == "Midnight" | strIntFrameColor == "Silver" | strIntFrameColor == "1st Custom Color" | strIntSashColor == "Bronze" | strIntSashColor == "Midnight" | strIntSashColor == "Silver" | strIntSashColor == "1st Custom Color")
						{
							// The interior flag uses the same colour list on the interior film
							// frame and sash answers.
							bDGITop = true;
						}
					}
					// This test reads the flags as they stand, so a window seen after an FSC
					// window also has its colours checked against the FSC rules.
					if (blnFSCBox | blnFSCBoxTransom)
					{
						// only good for the fsc products
						if (strBaseColor == "Cloud" | strBaseColor == "Sahara")
						{
							// Cloud or Sahara base colour sets the white-base flag, which gives
							// the lowest-priority FSC mull type or item.
							bFSCBaseWhite = true;
						}
						// The FSC colour rules are not exclusive. A window may set several of
						// these flags, and later steps let the last matching one win.
						if (((strExtFrameColor == "Bronze" | strExtFrameColor == "Midnight") & (strIntFrameColor == "Bronze" | strIntFrameColor == "Midnight")) | ((strExtSashColor == "Bronze" | strExtSashColor == "Midnight") & (strIntSashColor == "Bronze" | strIntSashColor == "Midnight")))
						{
							// Example: a Bronze exterior frame with a Midnight interior frame sets
							// the Ext-Int flag.
							bFSCExtIntColor = true;
						}
						if (((strExtFrameColor == "Bronze" | strExtFrameColor == "Midnight") & strIntFrameColor == "None") | ((strExtSashColor == "Bronze" | strExtSashColor == "Midnight") & strIntSashColor == "None"))
						{
							// Example: a Midnight exterior sash with interior sash "None" sets the
							// Ext-None flag, which maps to the "FSC Ext-Base Color Mull" name.
							bFSCExtNoneColor = true;
						}
					}
					if (CSSharedFunctions.CC_IsAwning(oSide))
					{
						// Awning on the top side feeds the Door and blank awning rules of the
						// horizontal chain.
						blnAwningTop = true;
					}
					if (CSSharedFunctions.CC_IsCasementProduct(oSide))
					{
						// Casement on top is used by the DirectSet, Door and Casement pairings.
						blnCasementTop = true;
					}
					if (CSSharedFunctions.CC_IsVinyl(oSide))
					{
						// blnVinyl decides between the non-vinyl chain and the Window or
						// ForgentShapeMull types, and also between the pricing branches later.
						blnVinyl = true;
					}
					if (CSSharedFunctions.CC_IsStandardAwningMull(oSide))
					{
						// blnStdAwnMull is raised from the top or left side, never from the bottom
						// or right scans.
						blnStdAwnMull = true;
					}
					if (CSSharedFunctions.CC_IsLatitude(oSide))
					{
						blnLatitude = true;
					}
					if (CSSharedFunctions.CC_IsWindquest(oSide))
					{
						blnWindquest = true;
					}
					if (CSSharedFunctions.CC_IsForgent(oSide))
					{
						blnForgent = true;
					}
					if (CSSharedFunctions.CC_IsVivante(oSide))
					{
						blnVivante = true;
					}
					// A radius head on either side makes the horizontal type "Radius" unless that
					// side is multi-wide priced.
					if (CSSharedFunctions.CC_IsRadiusHead(oSide))
					{
						blnRadiusTop = true;
						//Half Radius, Quarter Radius, Elliptical
					}
					if (CSSharedFunctions.CC_IsDHProduct(oSide))
					{
						// blnDHTop is raised here, but the horizontal chain keys its "DH" type on
						// the sawtooth flags.
						blnDHTop = true;
						//Double Hung or Single Hung
					}
					// A hung transom marks the side as sawtooth; the same test appears again below
					// and sets the same flag.
					if (CSSharedFunctions.CC_IsDoubleSingleHungTransom(oSide))
					{
						blnSawtoothTop = true;
					}
					// An exterior door on top only counts in the Latitude field mull rule; the
					// horizontal Door type needs the door on the bottom.
					if (CSSharedFunctions.CC_IsExteriorDoor(oSide))
					{
						blnDoorTop = true;
					}
					// Magnum, any Magnum and Majesta products all share the Magnum flag and are
					// priced alike.
					if (CSSharedFunctions.CC_IsMagnum(oSide))
					{
						blnMagnumTop = true;
					}
					if (CSSharedFunctions.CC_IsAnyMagnum(oSide))
					{
						blnMagnumTop = true;
					}
					if (CSSharedFunctions.CC_IsMajestaProduct(oSide))
					{
						blnMagnumTop = true;
					}
					if (CSSharedFunctions.CC_IsInswingCasement(oSide))
					{
						blnInswingTop = true;
					}
					// Swinging door transoms join direct set and door pairings, and switch
					// Latitude field mulls to the HP cover.
					if (CSSharedFunctions.CC_IsSwingingDoorTransom(oSide))
					{
						blnSwingTransomTop = true;
					}
					// A pocket window on both sides gives the "PocketDH" type.
					if (CSSharedFunctions.CC_IsPocketWindow(oSide))
					{
						blnPocketTop = true;
					}
					// Direct set on one side only, with matching products on both, gives a
					// DirectSet type.
					if (CSSharedFunctions.CC_IsDirectSet(oSide))
					{
						blnDirSetTop = true;
					}
					if (CSSharedFunctions.CC_IsDoubleSingleHungTransom(oSide))
					{
						blnSawtoothTop = true;
					}
					if (CSSharedFunctions.CC_IsCasementAwningTransom(oSide))
					{
						// blnTCTop is raised here, but only the vertical chain pairs
						// transom-casement sides.
						blnTCTop = true;
					}
					// The price series is overwritten window by window. The last window that
					// matches a series decides strPriceCategory for the whole mull, and the order
					// of these tests sets the winner when one window matches several.
					if (CSSharedFunctions.CC_IsClassic(oSide))
					{
						strPriceCategory = "Classic Series";
					}
					if (CSSharedFunctions.CC_IsUltra(oSide))
					{
						strPriceCategory = "Ultra Series";
					}
					if (CSSharedFunctions.CC_IsHeritage(oSide))
					{
						strPriceCategory = "Heritage Series";
					}
					if (CSSharedFunctions.CC_IsVistaLuxe(oSide))
					{
						strPriceCategory = "VistaLuxe Collection";
					}
					// Multi-wide casement pricing keeps radius sides from the plain Radius rule
					// and forms the multi-wide casement rules.
					if (CSSharedFunctions.CC_MultiWideCasementPricing(oSide))
					{
						blnMultiWideTop = true;
					}
					// The first window of a multi-wide casement decides between "Casement" and the
					// two-space type.
					if (CSSharedFunctions.CC_IsFirstOfMultiWideCS(oSide))
					{
						blnFirstMultiWideTop = true;
					}
					// Standard awning height is checked for the top side here but only the bottom
					// side's flag is read in the chain.
					if (CSSharedFunctions.CC_IsStandardAwningMullHeight(oSide))
					{
						blnStdAwnHeightTop = true;
					}
					// blnInteg is shared across all sides and decides whether a 4500 integral mull
					// keeps its each price.
					if (CSSharedFunctions.CC_Is4500IntegralMullCharge(oSide))
					{
						blnInteg = true;
					}
					if (CSSharedFunctions.CC_IsVistaLuxe(oSide))
					{
						blnVLTop = true;
					}
					if (CSSharedFunctions.CC_IsVivante(oSide))
					{
						blnVivanteTop = true;
					}
					// Both tests must pass (Ultra series and tilt-turn) for the tilt-turn pairing.
					if (CSSharedFunctions.CC_IsUltra(oSide) & CSSharedFunctions.CC_IsTiltTurn(oSide))
					{
						blnUltraTTTop = true;
					}
					// A picture awning on top keeps the standard-mull awning rule from giving the
					// no-charge type.
					if (CSSharedFunctions.CC_IsCasementAwningPicture(oSide))
					{
						blnPicAwTop = true;
					}
					// Sash set flags split the casement direct set pairs into DirectSet and
					// no-charge types.
					if (CSSharedFunctions.CC_IsAnySashSet(oSide))
					{
						blnSashSetTop = true;
					}
				}

				// windows below the mull
				hoWindows11 = ((List<IMulled>)oMull.BottomWindows).GetEnumerator();
				// The bottom scan does not clear blnVinylType, read the base colour, raise the
				// FSC, standard awning or Windquest-only flags differently, or set
				// strPriceCategory; those come from the top side alone on a horizontal call.
				while (hoWindows11.MoveNext())
				{
					oSide = (Window)hoWindows11.Current;
					strValueToUse = "";
					strSashMat = CSSharedFunctions.GetQuestionCurrentBackEndValue(oSide, "Unit", "Sash Material", true, ref strValueToUse);
					strValueToUse = "";
					strExtFrameColor = CSSharedFunctions.GetQuestionCurrentBackEndValue(oSide, "Species-Finish-Color", "Exterior Film Frame Color", true, ref strValueToUse);
					strValueToUse = "";
					strExtSashColor = CSSharedFunctions.GetQuestionCurrentBackEndValue(oSide, "Species-Finish-Color", "Exterior Film Sash Color", true, ref strValueToUse);
					strValueToUse = "";
					strIntFrameColor = CSSharedFunctions.GetQuestionCurrentBackEndValue(oSide, "Species-Finish-Color", "Interior Film Frame Color", true, ref strValueToUse);
					strValueToUse = "";
					strIntSashColor = CSSharedFunctions.GetQuestionCurrentBackEndValue(oSide, "Species-Finish-Color", "Interior Film Sash Color", true, ref strValueToUse);
					strValueToUse = "";
					strIntFinish = CSSharedFunctions.GetQuestionCurrentBackEndValue(oSide, "Species-Finish-Color", "Interior Finish", true, ref strValueToUse);
					strValueToUse = "";
					strModel = CSSharedFunctions.GetQuestionCurrentBackEndValue(oSide, "Unit", "Model", true, ref strValueToUse);
					strValueToUse = "";
					strInterior = CSSharedFunctions.GetQuestionCurrentBackEndValue(oSide, "Species-Finish-Color", "Interior Frame Finish", true, ref strValueToUse);
					// blnVivante may already be true from the top side, so each bottom window then
					// gets a margin lookup with its own finish.
					if (blnVivante)
					{
						vivanteMargin = oCommon.LookupPricingAttr(strInterior, "1665", "-", "-", (int)Math.Round(fltPriceLevel));
					}
					if (CSSharedFunctions.CC_IsCasementProduct(oSide))
					{
						blnCasementBottom = true;
					}
					if (CSSharedFunctions.CC_IsAwning(oSide))
					{
						blnAwningBottom = true;
					}
					if (CSSharedFunctions.CC_IsVinyl(oSide))
					{
						blnVinyl = true;
					}
					if (CSSharedFunctions.CC_IsLatitude(oSide))
					{
						blnLatitude = true;
					}
					if (CSSharedFunctions.CC_IsWindquest(oSide))
					{
						blnWindquest = true;
					}
					if (CSSharedFunctions.CC_IsForgent(oSide))
					{
						blnForgent = true;
					}
					// Same exact model matches as on the top side, so bottom Forgent windows can
					// also select the Glastra tables.
					if (CSSharedFunctions.CC_IsForgent(oSide) & strModel == "Glastra/Wood")
					{
						blnGlastraWood = true;
						//Wood Box
					}
					if (CSSharedFunctions.CC_IsForgent(oSide) & strModel == "Glastra")
					{
						blnGlastraExt = true;
						// Extruded Box
					}
					// A Vivante window on either side makes the whole mull use the Vivante pricing
					// near the end.
					if (CSSharedFunctions.CC_IsVivante(oSide))
					{
						blnVivante = true;
					}
					// Unlike the top side, the bottom scan sets the 4500 flags even when an FSC
					// product was seen, because it has no FSC exclusion.
					if (CSSharedFunctions.CC_Is4500(oSide))
					{
						bln4500 = true;
						bOW3F5 = true;
						if (strExtFrameColor == "Bronze" | strExtFrameColor == "Midnight" | strExtFrameColor == "Silver" | strExtFrameColor == "1st Custom Color" | strExtSashColor == "Bronze" | strExtSashColor == "Midnight" | strExtSashColor == "Silver" | strExtSashColor == "1st Custom Color")
						{
							bDGEBottom = true;
						}
						if (strIntFrameColor == "Bronze" | strIntFrameColor == "Midnight" | strIntFrameColor == "Silver" | strIntFrameColor == "1st Custom Color" | strIntSashColor == "Bronze" | strIntSashColor == "Midnight" | strIntSashColor == "Silver" | strIntSashColor == "1st Custom Color")
						{
							bDGIBottom = true;
						}
					}
					if (CSSharedFunctions.CC_IsRadiusHead(oSide))
					{
						blnRadiusBottom = true;
					}
					if (CSSharedFunctions.CC_IsDHProduct(oSide))
					{
						// blnDHBottom is raised but the horizontal chain's DH type uses the
						// sawtooth flags instead.
						blnDHBottom = true;
					}
					if (CSSharedFunctions.CC_IsExteriorDoor(oSide))
					{
						blnDoorBottom = true;
					}
					// Magnum, any Magnum and Majesta all raise the bottom Magnum flag, which also
					// switches the dimension tables to 42 and 44.
					if (CSSharedFunctions.CC_IsMagnum(oSide))
					{
						blnMagnumBottom = true;
					}
					if (CSSharedFunctions.CC_IsAnyMagnum(oSide))
					{
						blnMagnumBottom = true;
					}
					if (CSSharedFunctions.CC_IsMajestaProduct(oSide))
					{
						blnMagnumBottom = true;
					}
					if (CSSharedFunctions.CC_IsInswingCasement(oSide))
					{
						blnInswingBottom = true;
					}
					if (CSSharedFunctions.CC_IsSwingingDoorTransom(oSide))
					{
						blnSwingTransomBottom = true;
					}
					if (CSSharedFunctions.CC_IsPocketWindow(oSide))
					{
						blnPocketBottom = true;
					}
					if (CSSharedFunctions.CC_IsDirectSet(oSide))
					{
						blnDirSetBottom = true;
					}
					if (CSSharedFunctions.CC_IsDoubleSingleHungTransom(oSide))
					{
						blnSawtoothBottom = true;
					}
					if (CSSharedFunctions.CC_IsCasementAwningTransom(oSide))
					{
						blnTCBottom = true;
					}
					if (CSSharedFunctions.CC_MultiWideCasementPricing(oSide))
					{
						blnMultiWideBottom = true;
					}
					if (CSSharedFunctions.CC_IsFirstOfMultiWideCS(oSide))
					{
						blnFirstMultiWideBottom = true;
					}
					if (CSSharedFunctions.CC_IsStandardAwningMullHeight(oSide))
					{
						blnStdAwnHeightBottom = true;
					}
					if (CSSharedFunctions.CC_IsVistaLuxe(oSide))
					{
						blnVLBottom = true;
					}
					if (CSSharedFunctions.CC_IsVivante(oSide))
					{
						blnVivanteBottom = true;
					}
					// The integral charge flag can come from any side and is not cleared
					// afterwards.
					if (CSSharedFunctions.CC_Is4500IntegralMullCharge(oSide))
					{
						blnInteg = true;
					}
					if (CSSharedFunctions.CC_IsUltra(oSide) & CSSharedFunctions.CC_IsTiltTurn(oSide))
					{
						blnUltraTTBottom = true;
					}
					if (CSSharedFunctions.CC_IsAnySashSet(oSide))
					{
						blnSashSetBottom = true;
					}
				}
				// Mull sizes are in inches; dividing by 12 gives feet. For example, 84 in becomes
				// 7 ft, which is over the 6 ft line below.
				fltWidthFt = oMull.Width / 12f;
				// A mull type is chosen only when both sides hold windows. With one side empty,
				// strMullType stays the single-space value, meaning no attribute price.
				if (oMull.HasTopAndBottomWindows())
				{
					// The first matching rule wins, so the order of this chain sets precedence.
					// Vivante and VistaLuxe are tested before radius, direct set, door and the
					// rest.
					if (!blnVinyl)
					{
						// Vivante on both sides gives "Vivante" with a standard mull and
						// "VivanteImpact" for any other option.
						if (blnVivanteTop & blnVivanteBottom & blnStdMull)
						{
							strMullType = "Vivante";
						}
						else if (blnVivanteTop & blnVivanteBottom)
						{
							strMullType = "VivanteImpact";
						}
						else if (blnVLTop & blnVLBottom & blnStdMull)
						{
							strMullType = "VistaLuxe";
						}
						else if (blnRadiusTop & !blnMultiWideTop | blnRadiusBottom & !blnMultiWideBottom)
						{
							strMullType = "Radius";
						}
						else if (blnRadiusTop & blnFirstMultiWideTop | blnRadiusBottom & blnFirstMultiWideBottom)
						{
							strMullType = "Radius";
						}
						else if (blnSawtoothTop & blnSawtoothBottom)
						{
							strMullType = "DH";
						}
						else if (blnCasementTop & blnDirSetTop & (blnCasementBottom & !blnDirSetBottom))
						{
							strMullType = "DirectSet";
						}
						else if (blnCasementTop & !blnDirSetTop & (blnCasementBottom & blnDirSetBottom))
						{
							strMullType = "DirectSet";
						}
						else if (blnSawtoothTop & blnDirSetTop & (blnSawtoothBottom & !blnDirSetBottom))
						{
							strMullType = "DirectSet";
						}
						else if (blnSawtoothTop & !blnDirSetTop & (blnSawtoothBottom & blnDirSetBottom))
						{
							strMullType = "DirectSet";
						}
						else if (blnSwingTransomTop & blnDirSetTop & (blnSwingTransomBottom & !blnDirSetBottom))
						{
							strMullType = "DirectSet";
						}
						else if (blnSwingTransomTop & !blnDirSetTop & (blnSwingTransomBottom & blnDirSetBottom))
						{
							strMullType = "DirectSet";
						}
						else if ((blnSwingTransomTop | blnAwningTop | blnCasementTop) & blnDoorBottom)
						{
							strMullType = "Door";
						}
						else if (blnInswingTop & blnInswingBottom)
						{
							strMullType = "InswingCasement";
						}
						else if (blnPocketTop & blnPocketBottom)
						{
							strMullType = "PocketDH";
						}
						else if (blnStdAwnHeightBottom & (blnAwningTop & blnAwningBottom) & (blnStdAwnMullTop | blnStdAwnMullBottom))
						{
							// A single space means "no attribute charge". The attribute lookup is
							// skipped for exactly this value.
							strMullType = " ";
						}
						else if (blnAwningTop & (blnAwningBottom & !blnPicAwTop) & blnStdAwnHeightBottom & blnStdMull)
						{
							strMullType = " ";
						}
						else if (blnCasementTop & blnDirSetTop & blnSashSetTop & blnCasementBottom & blnDirSetBottom & !blnSashSetBottom)
						{
							strMullType = "DirectSet";
						}
						else if (blnCasementTop & blnDirSetTop & !blnSashSetTop & blnCasementBottom & blnDirSetBottom & blnSashSetBottom)
						{
							strMullType = "DirectSet";
						}
						else if ((blnMultiWideTop | blnStdAwnMull) & (blnMultiWideBottom | blnStdAwnMull) & blnFirstMultiWideTop)
						{
							strMullType = "Casement";
						}
						else if (blnMultiWideTop & blnMultiWideBottom & !blnFirstMultiWideTop)
						{
							// Two spaces is not the no-charge value. A lookup is still made for
							// it, and the result depends on what the table holds under that key.
							strMullType = "  ";
						}
						else if (blnCasementTop & blnDirSetTop & blnCasementBottom & blnDirSetBottom)
						{
							strMullType = " ";
						}
						else if (blnCasementTop & blnCasementBottom)
						{
							strMullType = "Casement";
						}
						else if (blnUltraTTTop & blnUltraTTBottom)
						{
							strMullType = "UltraTiltTurn";
						}
						else if (blnMagnumTop | blnMagnumBottom)
						{
							strMullType = "Magnum";
						}
					}
					else if (blnVinyl & (blnStdMull | blnFlushMull) & !blnFieldMull & !bln4500 | blnForgent & (blnFlushMull | blnFixed1078))
					{
						// blnVinylType is still true only when every top window had WindowType
						// Vinyl.
						if (blnVinylType)
						{
							// 6 ft is 72 in. A mull of 72 in or less prices as "Window1", and
							// anything longer as "Window2".
							if (fltWidthFt <= 6f)
							{
								strMullType = "Window1";
							}
							else
							{
								strMullType = "Window2";
							}
						}
						else
						{
							// Non-vinyl-type Forgent units use the Forgent shape mull types at the
							// same 6 ft split, for example 80 in (6.67 ft) gives
							// "ForgentShapeMull2".
							if (fltWidthFt <= 6f)
							{
								strMullType = "ForgentShapeMull1";
							}
							else
							{
								strMullType = "ForgentShapeMull2";
							}
						}
					}
				}
			}
			else if (oMull.MullOrientation == MullOrientations.Vertical & strWhichWay == "Vertical")
			{
				// Height in feet drives the vertical length charges; for example, 60 in gives 5
				// ft.
				fltHeightFt = oMull.Height / 12f;
				// windows left of the mull
				hoWindows12 = ((List<IMulled>)oMull.LeftWindows).GetEnumerator();
				// MoveNext on an empty left list ends at once; the counts and left flags then stay
				// at their defaults.
				while (hoWindows12.MoveNext())
				{
					oSide = (Window)hoWindows12.Current;
					// intLeftCount numbers the left windows from 1 in list order. The casement and
					// direct set flags for positions 2 to 4 let matching positions on each side be
					// paired.
					intLeftCount = intLeftCount + 1;
					if (oSide.WindowType != WindowTypes.Vinyl)
					{
						blnVinylType = false;
					}
					strValueToUse = "";
					strSashMat = CSSharedFunctions.GetQuestionCurrentBackEndValue(oSide, "Unit", "Sash Material", true, ref strValueToUse);
					strValueToUse = "";
					// Panel thickness, clad profile and operation are read for every window but
					// only used once a door has been seen on this side.
					strPanelThickness = CSSharedFunctions.GetQuestionCurrentBackEndValue(oSide, "Unit", "Panel Thickness", true, ref strValueToUse);
					strValueToUse = "";
					strCladProfile = CSSharedFunctions.GetQuestionCurrentBackEndValue(oSide, "Unit", "Clad Profile", true, ref strValueToUse);
					strValueToUse = "";
					strOperation = CSSharedFunctions.GetQuestionCurrentBackEndValue(oSide, "Unit", "Operation", true, ref strValueToUse);
					strValueToUse = "";
					strBaseColor = CSSharedFunctions.GetQuestionCurrentBackEndValue(oSide, "Species-Finish-Color", "Base Color", true, ref strValueToUse);
					strValueToUse = "";
					strIntFinish = CSSharedFunctions.GetQuestionCurrentBackEndValue(oSide, "Species-Finish-Color", "Interior Finish", true, ref strValueToUse);
					strValueToUse = "";
					strExtFrameColor = CSSharedFunctions.GetQuestionCurrentBackEndValue(oSide, "Species-Finish-Color", "Exterior Film Frame Color", true, ref strValueToUse);
					strValueToUse = "";
					strExtSashColor = CSSharedFunctions.GetQuestionCurrentBackEndValue(oSide, "Species-Finish-Color", "Exterior Film Sash Color", true, ref strValueToUse);
					strValueToUse = "";
					strIntFrameColor = CSSharedFunctions.GetQuestionCurrentBackEndValue(oSide, "Species-Finish-Color", "Interior Film Frame Color", true, ref strValueToUse);
					strValueToUse = "";
					strIntSashColor = CSSharedFunctions.GetQuestionCurrentBackEndValue(oSide, "Species-Finish-Color", "Interior Film Sash Color", true, ref strValueToUse);
					strValueToUse = "";
					strModel = CSSharedFunctions.GetQuestionCurrentBackEndValue(oSide, "Unit", "Model", true, ref strValueToUse);
					strValueToUse = "";
					strInterior = CSSharedFunctions.GetQuestionCurrentBackEndValue(oSide, "Species-Finish-Color", "Interior Frame Finish", true, ref strValueToUse);
					if (blnVivante)
					{
						// The same margin lookup as on the horizontal sides, keyed by this left
						// window's interior frame finish.
						vivanteMargin = oCommon.LookupPricingAttr(strInterior, "1665", "-", "-", (int)Math.Round(fltPriceLevel));
					}
					// Each left window overwrites this, so only the last left window's box width
					// is kept.
					fltLeftBoxWidth = CSSharedFunctions.CustomValue("CalculateMullBoxWidth", oCommon, oSide);
					if (CSSharedFunctions.CC_IsCasementProduct(oSide))
					{
						blnCasementLeft = true;
					}
					// & evaluates both sides, so the casement test runs again for every window;
					// only the window at position 2 can set this flag.
					if (intLeftCount == 2 & CSSharedFunctions.CC_IsCasementProduct(oSide))
					{
						blnCasementLeft2 = true;
					}
					if (intLeftCount == 3 & CSSharedFunctions.CC_IsCasementProduct(oSide))
					{
						blnCasementLeft3 = true;
					}
					if (intLeftCount == 4 & CSSharedFunctions.CC_IsCasementProduct(oSide))
					{
						blnCasementLeft4 = true;
					}
					if (CSSharedFunctions.CC_IsVinyl(oSide))
					{
						blnVinyl = true;
					}
					if (CSSharedFunctions.CC_IsStandardAwningMull(oSide))
					{
						blnStdAwnMull = true;
					}
					if (CSSharedFunctions.CC_IsLatitude(oSide))
					{
						blnLatitude = true;
					}
					if (CSSharedFunctions.CC_IsWindquest(oSide))
					{
						blnWindquest = true;
					}
					if (CSSharedFunctions.CC_IsForgent(oSide))
					{
						blnForgent = true;
					}
					if (CSSharedFunctions.CC_IsForgent(oSide) & strModel == "Glastra/Wood")
					{
						blnGlastraWood = true;
						//Wood Box
					}
					if (CSSharedFunctions.CC_IsForgent(oSide) & strModel == "Glastra")
					{
						blnGlastraExt = true;
						// Extruded Box
					}
					if (CSSharedFunctions.CC_IsFSCSlidingDoor(oSide))
					{
						blnFSCBox = true;
					}
					if (CSSharedFunctions.CC_IsFSCSlidingDoorTransom(oSide))
					{
						blnFSCBoxTransom = true;
					}
					if (CSSharedFunctions.CC_IsVivante(oSide))
					{
						blnVivante = true;
					}
					if (CSSharedFunctions.CC_Is4500(oSide) & !(blnFSCBox | blnFSCBoxTransom))
					{
						// only good for these non fsc products
						bln4500 = true;
						bOW3F5 = true;
						if (strExtFrameColor == "Bronze" | strExtFrameColor == "Midnight" | strExtFrameColor == "Silver" | strExtFrameColor == "1st Custom Color" | strExtSashColor == "Bronze" | strExtSashColor == "Midnight" | strExtSashColor == "Silver" | strExtSashColor == "1st Custom Color")
						{
							bDGELeft = true;
						}
						if (strIntFrameColor == "Bronze" | strIntFrameColor == "Midnight" | strIntFrameColor == "Silver" | strIntFrameColor == "1st Custom Color" | strIntSashColor == "Bronze" | strIntSashColor == "Midnight" | strIntSashColor == "Silver" | strIntSashColor == "1st Custom Color")
						{
							bDGILeft = true;
						}
					}
					if (blnFSCBox | blnFSCBoxTransom)
					{
						// only good for the fsc products
						if (strBaseColor == "Cloud" | strBaseColor == "Sahara")
						{
							bFSCBaseWhite = true;
						}
						if (((strExtFrameColor == "Bronze" | strExtFrameColor == "Midnight") & (strIntFrameColor == "Bronze" | strIntFrameColor == "Midnight")) | ((strExtSashColor == "Bronze" | strExtSashColor == "Midnight") & (strIntSashColor == "Bronze" | strIntSashColor == "Midnight")))
						{
							bFSCExtIntColor = true;
						}
						if (((strExtFrameColor == "Bronze" | strExtFrameColor == "Midnight") & strIntFrameColor == "None") | ((strExtSashColor == "Bronze" | strExtSashColor == "Midnight") & strIntSashColor == "None"))
						{
							bFSCExtNoneColor = true;
						}
					}
					if (CSSharedFunctions.CC_IsRadiusHead(oSide))
					{
						blnRadiusLeft = true;
						// Half Radius, Quarter Radius, Elliptical
					}
					if (CSSharedFunctions.CC_IsDHProduct(oSide))
					{
						blnDHLeft = true;
						// Double Hung or Single Hung
					}
					// Double hung or single hung on the left sets the check flag used, with the
					// sawtooth flags, for the added "DH" charge.
					if (CSSharedFunctions.CC_IsDoubleHung(oSide) | CSSharedFunctions.CC_IsSingleHung(oSide))
					{
						blnDHCheckLeft = true;
					}
					if (CSSharedFunctions.CC_IsExteriorDoor(oSide))
					{
						blnDoorLeft = true;
					}
					// blnDoorLeft persists across left windows, so after one door every later left
					// window's panel, clad and operation answers are also read as door values.
					if (blnDoorLeft)
					{
						// Exterior door product
						if (strPanelThickness == "2 1/4\"")
						{
							// The thickness strings are matched exactly, including the inch mark;
							// a thickness other than these two sets neither flag.
							blnLeftDoor214 = true;
						}
						else if (strPanelThickness == "1 3/4\"")
						{
							blnLeftDoor134 = true;
						}
						if (strCladProfile == "Yes")
						{
							blnCladLeft = true;
						}
						if (strOperation == "Outswing")
						{
							blnLeftOutswing = true;
						}
					}
					// This repeats the door flag for fiberglass doors; the test above already sets
					// it for any exterior door.
					if (CSSharedFunctions.CC_IsExteriorDoor(oSide) & strSashMat == "Fiberglass")
					{
						blnDoorLeft = true;
					}
					if (CSSharedFunctions.CC_IsMagnum(oSide))
					{
						blnMagnumLeft = true;
					}
					if (CSSharedFunctions.CC_IsAnyMagnum(oSide))
					{
						blnMagnumLeft = true;
					}
					if (CSSharedFunctions.CC_IsMajestaProduct(oSide))
					{
						blnMagnumLeft = true;
					}
					// On the vertical sides OW Classic windows also count as Magnum for the DH and
					// dimension table choices.
					if (CSSharedFunctions.CC_IsOWClassic(oSide))
					{
						blnMagnumLeft = true;
					}
					if (CSSharedFunctions.CC_IsInswingCasement(oSide))
					{
						blnInswingLeft = true;
					}
					if (CSSharedFunctions.CC_IsSwingingDoorTransom(oSide))
					{
						blnSwingTransomLeft = true;
					}
					if (CSSharedFunctions.CC_IsPocketWindow(oSide))
					{
						blnPocketLeft = true;
					}
					if (CSSharedFunctions.CC_IsDirectSet(oSide))
					{
						blnDirSetLeft = true;
					}
					if (intLeftCount == 2 & CSSharedFunctions.CC_IsDirectSet(oSide))
					{
						blnDirSetLeft2 = true;
					}
					if (intLeftCount == 3 & CSSharedFunctions.CC_IsDirectSet(oSide))
					{
						blnDirSetLeft3 = true;
					}
					if (intLeftCount == 4 & CSSharedFunctions.CC_IsDirectSet(oSide))
					{
						blnDirSetLeft4 = true;
					}
					if (CSSharedFunctions.CC_IsDoubleSingleHungTransom(oSide))
					{
						blnSawtoothLeft = true;
					}
					if (CSSharedFunctions.CC_IsCasementAwningTransom(oSide))
					{
						blnTCLeft = true;
					}
					// The last left window matching a series sets the category; the right scan can
					// then overwrite it again.
					if (CSSharedFunctions.CC_IsClassic(oSide))
					{
						strPriceCategory = "Classic Series";
					}
					if (CSSharedFunctions.CC_IsUltra(oSide))
					{
						strPriceCategory = "Ultra Series";
					}
					if (CSSharedFunctions.CC_IsHeritage(oSide))
					{
						strPriceCategory = "Heritage Series";
					}
					if (CSSharedFunctions.CC_IsVistaLuxe(oSide))
					{
						strPriceCategory = "VistaLuxe Collection";
					}
					// & evaluates all three, and spread or steel stiffener options keep the left
					// multi-wide flag off.
					if (CSSharedFunctions.CC_MultiWideCasementPricing(oSide) & !blnSpreadMull & !blnStdStruct)
					{
						// not for steel stiffener
						blnMultiWideLeft = true;
					}
					// The formula flag can be set from either vertical side.
					if (CSSharedFunctions.CC_MultiWideCasementPricingByFormula(oSide))
					{
						blnMultiWidePricingFormula = true;
					}
					// Special geo stat on either side stops a double hung pair from taking the
					// "DH" type.
					if (CSSharedFunctions.CC_IsSpecialGeoStat(oSide))
					{
						blnSpecialGeoStat = true;
					}
					if (CSSharedFunctions.CC_IsVistaLuxe(oSide))
					{
						blnVLLeft = true;
					}
					if (CSSharedFunctions.CC_IsVivante(oSide))
					{
						blnVivanteLeft = true;
					}
					if (CSSharedFunctions.CC_Is4500IntegralMullCharge(oSide))
					{
						blnInteg = true;
					}
					if (CSSharedFunctions.CC_IsUltra(oSide) & CSSharedFunctions.CC_IsTiltTurn(oSide))
					{
						blnUltraTTLeft = true;
					}
					// CC_IsWindow marks a window on this side for the Door2Window rule.
					if (CSSharedFunctions.CC_IsWindow(oSide))
					{
						blnWindowLeft = true;
					}
				}
				// windows right of the mull
				hoWindows13 = ((List<IMulled>)oMull.RightWindows).GetEnumerator();
				while (hoWindows13.MoveNext())
				{
					oSide = (Window)hoWindows13.Current;
					if (oSide.WindowType != WindowTypes.Vinyl)
					{
						blnVinylType = false;
					}
					// The right count is raised after the vinyl type check; the order does not
					// change the result since both happen before the positional tests.
					intRightCount = intRightCount + 1;
					strValueToUse = "";
					strSashMat = CSSharedFunctions.GetQuestionCurrentBackEndValue(oSide, "Unit", "Sash Material", true, ref strValueToUse);
					strValueToUse = "";
					strPanelThickness = CSSharedFunctions.GetQuestionCurrentBackEndValue(oSide, "Unit", "Panel Thickness", true, ref strValueToUse);
					strValueToUse = "";
					strCladProfile = CSSharedFunctions.GetQuestionCurrentBackEndValue(oSide, "Unit", "Clad Profile", true, ref strValueToUse);
					strValueToUse = "";
					strOperation = CSSharedFunctions.GetQuestionCurrentBackEndValue(oSide, "Unit", "Operation", true, ref strValueToUse);
					strValueToUse = "";
					strModel = CSSharedFunctions.GetQuestionCurrentBackEndValue(oSide, "Unit", "Model", true, ref strValueToUse);
					strValueToUse = "";
					strBaseColor = CSSharedFunctions.GetQuestionCurrentBackEndValue(oSide, "Species-Finish-Color", "Base Color", true, ref strValueToUse);
					strValueToUse = "";
					strIntFinish = CSSharedFunctions.GetQuestionCurrentBackEndValue(oSide, "Species-Finish-Color", "Interior Finish", true, ref strValueToUse);
					strValueToUse = "";
					strExtFrameColor = CSSharedFunctions.GetQuestionCurrentBackEndValue(oSide, "Species-Finish-Color", "Exterior Film Frame Color", true, ref strValueToUse);
					strValueToUse = "";
					strExtSashColor = CSSharedFunctions.GetQuestionCurrentBackEndValue(oSide, "Species-Finish-Color", "Exterior Film Sash Color", true, ref strValueToUse);
					strValueToUse = "";
					strIntFrameColor = CSSharedFunctions.GetQuestionCurrentBackEndValue(oSide, "Species-Finish-Color", "Interior Film Frame Color", true, ref strValueToUse);
					strValueToUse = "";
					strIntSashColor = CSSharedFunctions.GetQuestionCurrentBackEndValue(oSide, "Species-Finish-Color", "Interior Film Sash Color", true, ref strValueToUse);
					strValueToUse = "";
					strInterior = CSSharedFunctions.GetQuestionCurrentBackEndValue(oSide, "Species-Finish-Color", "Interior Frame Finish", true, ref strValueToUse);
					if (blnVivante)
					{
						vivanteMargin = oCommon.LookupPricingAttr(strInterior, "1665", "-", "-", (int)Math.Round(fltPriceLevel));
					}
					// Both box width variables get the same call; fltRightBoxWidth2 keeps this
					// window's own width for the sum below.
					fltRightBoxWidth = CSSharedFunctions.CustomValue("CalculateMullBoxWidth", oCommon, oSide);
					fltRightBoxWidth2 = CSSharedFunctions.CustomValue("CalculateMullBoxWidth", oCommon, oSide);
					// With exactly one left window so far, the right box width becomes the left
					// width plus this right window's width. With more left windows, only the right
					// window's own width is kept.
					if (intLeftCount == 1)
					{
						// Example: a left box width of 30 and a right window width of 36 with one
						// left window gives 66.
						fltRightBoxWidth = fltLeftBoxWidth + fltRightBoxWidth2;
					}
					if (CSSharedFunctions.CC_IsCasementProduct(oSide))
					{
						blnCasementRight = true;
					}
					// Only the right window at position 2 can set this flag, pairing it with the
					// left window at position 2.
					if (intRightCount == 2 & CSSharedFunctions.CC_IsCasementProduct(oSide))
					{
						blnCasementRight2 = true;
					}
					if (intRightCount == 3 & CSSharedFunctions.CC_IsCasementProduct(oSide))
					{
						blnCasementRight3 = true;
					}
					if (intRightCount == 4 & CSSharedFunctions.CC_IsCasementProduct(oSide))
					{
						blnCasementRight4 = true;
					}
					if (CSSharedFunctions.CC_IsVinyl(oSide))
					{
						blnVinyl = true;
					}
					if (CSSharedFunctions.CC_IsLatitude(oSide))
					{
						blnLatitude = true;
					}
					if (CSSharedFunctions.CC_IsWindquest(oSide))
					{
						blnWindquest = true;
					}
					if (CSSharedFunctions.CC_IsForgent(oSide))
					{
						blnForgent = true;
					}
					if (CSSharedFunctions.CC_IsForgent(oSide) & strModel == "Glastra/Wood")
					{
						blnGlastraWood = true;
						//Wood Box
					}
					if (CSSharedFunctions.CC_IsForgent(oSide) & strModel == "Glastra")
					{
						blnGlastraExt = true;
						// Extruded Box
					}
					if (CSSharedFunctions.CC_IsFSCSlidingDoor(oSide))
					{
						blnFSCBox = true;
					}
					if (CSSharedFunctions.CC_IsFSCSlidingDoorTransom(oSide))
					{
						blnFSCBoxTransom = true;
					}
					if (CSSharedFunctions.CC_IsVivante(oSide))
					{
						blnVivante = true;
					}
					// The same FSC exclusion as on the left applies; a 4500 window seen before any
					// FSC window still sets the flags.
					if (CSSharedFunctions.CC_Is4500(oSide) & !(blnFSCBox | blnFSCBoxTransom))
					{
						bln4500 = true;
						bOW3F5 = true;
						if (strExtFrameColor == "Bronze" | strExtFrameColor == "Midnight" | strExtFrameColor == "Silver" | strExtFrameColor == "1st Custom Color" | strExtSashColor == "Bronze" | strExtSashColor == "Midnight" | strExtSashColor == "Silver" | strExtSashColor == "1st Custom Color")
						{
							bDGERight = true;
						}
						if (strIntFrameColor == "Bronze" | strIntFrameColor == "Midnight" | strIntFrameColor == "Silver" | strIntFrameColor == "1st Custom Color" | strIntSashColor == "Bronze" | strIntSashColor == "Midnight" | strIntSashColor == "Silver" | strIntSashColor == "1st Custom Color")
						{
							bDGIRight = true;
						}
					}
					// On the right side the FSC colour flags are only raised for field mulls,
					// while the left side raises them for any mull type.
					if (blnFSCBox | blnFSCBoxTransom)
					{
						// only good for the fsc products
						if (blnFieldMull)
						{
							if (strBaseColor == "Cloud" | strBaseColor == "Sahara")
							{
								bFSCBaseWhite = true;
							}
							if (((strExtFrameColor == "Bronze" | strExtFrameColor == "Midnight") & (strIntFrameColor == "Bronze" | strIntFrameColor == "Midnight")) | ((strExtSashColor == "Bronze" | strExtSashColor == "Midnight") & (strIntSashColor == "Bronze" | strIntSashColor == "Midnight")))
							{
								bFSCExtIntColor = true;
							}
							if (((strExtFrameColor == "Bronze" | strExtFrameColor == "Midnight") & strIntFrameColor == "None") | ((strExtSashColor == "Bronze" | strExtSashColor == "Midnight") & strIntSashColor == "None"))
							{
								bFSCExtNoneColor = true;
							}
						}
					}
					// Radius windows on this side force the "Radius" type unless the side is also
					// multi-wide casement priced.
					if (CSSharedFunctions.CC_IsRadiusHead(oSide))
					{
						blnRadiusRight = true;
						// Half Radius, Quarter Radius, Elliptical
					}
					if (CSSharedFunctions.CC_IsDHProduct(oSide))
					{
						blnDHRight = true;
						// Double Hung or Single Hung
					}
					if (CSSharedFunctions.CC_IsDoubleHung(oSide) | CSSharedFunctions.CC_IsSingleHung(oSide))
					{
						blnDHCheckRight = true;
					}
					if (CSSharedFunctions.CC_IsExteriorDoor(oSide))
					{
						blnDoorRight = true;
					}
					// blnDoorRight persists across windows. Once one door is seen, the panel, clad
					// and operation values of every later right window are also read as door
					// values.
					if (blnDoorRight)
					{
						// Exterior door product
						if (strPanelThickness == "2 1/4\"")
						{
							// Only exact "2 1/4\"" and "1 3/4\"" strings set the thickness flags.
							blnRightDoor214 = true;
						}
						else if (strPanelThickness == "1 3/4\"")
						{
							blnRightDoor134 = true;
						}
						if (strCladProfile == "Yes")
						{
							blnCladRight = true;
						}
						// An outswing door on this side, clad or in the Classic series, clears the
						// door mull charge.
						if (strOperation == "Outswing")
						{
							blnRightOutswing = true;
						}
					}
					// This only repeats the door flag for fiberglass doors; the test just above
					// already set it for any exterior door.
					if (CSSharedFunctions.CC_IsExteriorDoor(oSide) & strSashMat == "Fiberglass")
					{
						blnDoorRight = true;
					}
					if (CSSharedFunctions.CC_IsMagnum(oSide))
					{
						blnMagnumRight = true;
					}
					if (CSSharedFunctions.CC_IsAnyMagnum(oSide))
					{
						blnMagnumRight = true;
					}
					if (CSSharedFunctions.CC_IsMajestaProduct(oSide))
					{
						blnMagnumRight = true;
					}
					// OW Classic on the right also raises the right Magnum flag.
					if (CSSharedFunctions.CC_IsOWClassic(oSide))
					{
						blnMagnumRight = true;
					}
					if (CSSharedFunctions.CC_IsInswingCasement(oSide))
					{
						blnInswingRight = true;
					}
					if (CSSharedFunctions.CC_IsSwingingDoorTransom(oSide))
					{
						blnSwingTransomRight = true;
					}
					if (CSSharedFunctions.CC_IsPocketWindow(oSide))
					{
						blnPocketRight = true;
					}
					if (CSSharedFunctions.CC_IsDirectSet(oSide))
					{
						blnDirSetRight = true;
					}
					// Positional direct set flag for the right window at position 2; it is matched
					// with blnDirSetLeft2.
					if (intRightCount == 2 & CSSharedFunctions.CC_IsDirectSet(oSide))
					{
						blnDirSetRight2 = true;
					}
					if (intRightCount == 3 & CSSharedFunctions.CC_IsDirectSet(oSide))
					{
						blnDirSetRight3 = true;
					}
					if (intRightCount == 4 & CSSharedFunctions.CC_IsDirectSet(oSide))
					{
						blnDirSetRight4 = true;
					}
					if (CSSharedFunctions.CC_IsDoubleSingleHungTransom(oSide))
					{
						blnSawtoothRight = true;
					}
					if (CSSharedFunctions.CC_IsCasementAwningTransom(oSide))
					{
						blnTCRight = true;
					}
					// Unlike the left side, the right side's multi-wide flag is not suppressed for
					// spread or steel stiffener options.
					if (CSSharedFunctions.CC_MultiWideCasementPricing(oSide))
					{
						blnMultiWideRight = true;
					}
					if (CSSharedFunctions.CC_MultiWideCasementPricingByFormula(oSide))
					{
						blnMultiWidePricingFormula = true;
					}
					if (CSSharedFunctions.CC_IsSpecialGeoStat(oSide))
					{
						blnSpecialGeoStat = true;
					}
					if (CSSharedFunctions.CC_IsVistaLuxe(oSide))
					{
						blnVLRight = true;
					}
					if (CSSharedFunctions.CC_IsVivante(oSide))
					{
						blnVivanteRight = true;
					}
					if (CSSharedFunctions.CC_Is4500IntegralMullCharge(oSide))
					{
						blnInteg = true;
					}
					if (CSSharedFunctions.CC_IsUltra(oSide) & CSSharedFunctions.CC_IsTiltTurn(oSide))
					{
						blnUltraTTRight = true;
					}
					// CC_IsWindow on the right is paired with a left door for Door2Window.
					if (CSSharedFunctions.CC_IsWindow(oSide))
					{
						blnWindowRight = true;
					}
				}
				// Same first-match precedence as the horizontal chain. Here the corner types come
				// right after radius and take priority over direct set and door pairings.
				if (oMull.HasLeftAndRightWindows())
				{
					if (!blnVinyl)
					{
						// As in the horizontal chain, Vivante on both sides gives "Vivante" with a
						// standard mull and "VivanteImpact" otherwise.
						if (blnVivanteLeft & blnVivanteRight & blnStdMull)
						{
							strMullType = "Vivante";
						}
						else if (blnVivanteLeft & blnVivanteRight)
						{
							strMullType = "VivanteImpact";
						}
						else if (blnVLLeft & blnVLRight & blnStdMull)
						{
							strMullType = "VistaLuxe";
						}
						else if (blnRadiusLeft & !blnMultiWideLeft | blnRadiusRight & !blnMultiWideRight)
						{
							strMullType = "Radius";
						}
						else if (blnBoxedCornerMull)
						{
							strMullType = "BoxedCornerMull";
						}
						else if (blnBoxedCornerPost)
						{
							strMullType = "BoxedCornerPost";
						}
						else if (blnMiteredCornerWithoutPost)
						{
							strMullType = "MiteredCornerWithoutPost";
						}
						else if (blnMiteredCornerWithPost)
						{
							strMullType = "MiteredCornerWithPost";
						}
						else if (blnCasementLeft & blnDirSetLeft & (blnCasementRight & !blnDirSetRight))
						{
							strMullType = "DirectSet";
						}
						else if (blnCasementLeft & !blnDirSetLeft & (blnCasementRight & blnDirSetRight))
						{
							strMullType = "DirectSet";
						}
						else if (blnSawtoothLeft & blnDirSetLeft & (blnSawtoothRight & !blnDirSetRight))
						{
							strMullType = "DirectSet";
						}
						else if (blnSawtoothLeft & !blnDirSetLeft & (blnSawtoothRight & blnDirSetRight))
						{
							strMullType = "DirectSet";
						}
						else if (blnSwingTransomLeft & blnDirSetLeft & (blnSwingTransomRight & !blnDirSetRight))
						{
							strMullType = "DirectSet";
						}
						else if (blnSwingTransomLeft & !blnDirSetLeft & (blnSwingTransomRight & blnDirSetRight))
						{
							strMullType = "DirectSet";
						}
						else if (blnTCLeft & blnDirSetLeft & (blnTCRight & !blnDirSetRight))
						{
							strMullType = "DirectSet";
						}
						else if (blnTCLeft & !blnDirSetLeft & (blnTCRight & blnDirSetRight))
						{
							strMullType = "DirectSet";
						}
						else if (blnCasementLeft2 & blnDirSetLeft2 & (blnCasementRight2 & !blnDirSetRight2))
						{
							strMullType = "DirectSet";
						}
						else if (blnCasementLeft2 & !blnDirSetLeft2 & (blnCasementRight2 & blnDirSetRight2))
						{
							strMullType = "DirectSet";
						}
						else if (blnCasementLeft3 & blnDirSetLeft3 & (blnCasementRight3 & !blnDirSetRight3))
						{
							strMullType = "DirectSet";
						}
						else if (blnCasementLeft3 & !blnDirSetLeft3 & (blnCasementRight3 & blnDirSetRight3))
						{
							strMullType = "DirectSet";
						}
						else if (blnCasementLeft4 & blnDirSetLeft4 & (blnCasementRight4 & !blnDirSetRight4))
						{
							strMullType = "DirectSet";
						}
						else if (blnCasementLeft4 & !blnDirSetLeft4 & (blnCasementRight4 & blnDirSetRight4))
						{
							strMullType = "DirectSet";
						}
						else if (blnWindowLeft & !blnDoorLeft & blnDoorRight | blnDoorLeft & !blnDoorRight & blnWindowRight)
						{
							strMullType = "Door2Window";
						}
						else if (blnSwingTransomLeft & blnDoorRight)
						{
							strMullType = "Door";
						}
						else if (blnDoorLeft & blnSwingTransomRight)
						{
							strMullType = "Door";
						}
						else if (blnDoorLeft & blnDoorRight)
						{
							// "Door" here is subject to the door mull charge rule before its
							// attribute lookup.
							strMullType = "Door";
							// Doors of different panel thickness (1 3/4" against 2 1/4") on the
							// two sides get their own frame thickness charge instead of the plain
							// door charge.
							if (blnLeftDoor134 & blnRightDoor214)
							{
								strMullType = "DoorFrameThickness";
							}
							else if (blnLeftDoor214 & blnRightDoor134)
							{
								strMullType = "DoorFrameThickness";
							}
						}
						else if (blnInswingLeft & blnInswingRight)
						{
							strMullType = "InswingCasement";
						}
						else if (blnPocketLeft & blnPocketRight)
						{
							strMullType = "PocketDH";
						}
						else if (blnCasementLeft & blnCasementRight & blnStdAwnMull & blnStdMull)
						{
							strMullType = " ";
						}
						else if (blnCasementLeft & blnDirSetLeft & blnCasementRight & blnDirSetRight)
						{
							strMullType = " ";
						}
						else if (blnCasementLeft & !blnMultiWideLeft & (blnCasementRight & !blnMultiWideRight))
						{
							strMullType = "Casement";
						}
						else if (blnCasementLeft & blnMultiWideLeft & (blnCasementRight & !blnMultiWideRight))
						{
							strMullType = "Casement";
						}
						else if (blnCasementLeft & !blnMultiWideLeft & (blnCasementRight & blnMultiWideRight))
						{
							strMullType = "Casement";
						}
						else if (blnUltraTTLeft & blnUltraTTRight)
						{
							strMullType = "UltraTiltTurn";
						}
						else if (blnDHLeft & blnDHRight)
						{
							// Double hung pairs price as "DH" only when neither side is Magnum and
							// neither special geo stat flag is set. With a Magnum side they price
							// as "Magnum".
							if (!blnMagnumLeft & !blnMagnumRight)
							{
								if (!blnSpecialGeoStat & !blnSpecialGeoStatR)
								{
									strMullType = "DH";
								}
								else if (blnMagnumLeft | blnMagnumRight)
								{
									strMullType = "Magnum";
								}
							}
							else if (blnMagnumLeft | blnMagnumRight)
							{
								strMullType = "Magnum";
							}
						}
					}
					else if (blnVinyl & (blnStdMull | blnFlushMull) & !blnFieldMull & !bln4500 | blnForgent & (blnFlushMull | blnFixed1078))
					{
						if (blnVinylType)
						{
							// Example: a 72 in mull is 6 ft and gives "Window1"; 78 in is 6.5 ft
							// and gives "Window2".
							if (fltHeightFt <= 6f)
							{
								strMullType = "Window1";
							}
							else
							{
								strMullType = "Window2";
							}
						}
						else
						{
							if (fltHeightFt <= 6f)
							{
								strMullType = "ForgentShapeMull1";
							}
							else
							{
								strMullType = "ForgentShapeMull2";
							}
						}
					}
					else if (blnFSCBox | blnFSCBoxTransom)
					{
						if (blnFieldMull)
						{
							// These are separate ifs, so with several FSC colour flags set the
							// last one wins: Ext-Base over Ext-Int over Base.
							if (bFSCBaseWhite)
							{
								strMullType = "FSC Base Color Mull";
							}
							if (bFSCExtIntColor)
							{
								strMullType = "FSC Ext-Int Color Mull";
							}
							if (bFSCExtNoneColor)
							{
								strMullType = "FSC Ext-Base Color Mull";
							}
						}
					}
				}
			}

			// no door mull charge for outswing doors with clad profile or classic series
			blnDoorMullCharge = true;
			// A door mull is not charged when an outswing door on either side is clad or in the
			// Classic series. The test pairs each side's own clad and outswing flags; the series
			// is shared.
			if ((blnDoorLeft | blnDoorRight) && (((blnCladLeft | strPriceCategory == "Classic Series") & blnLeftOutswing) | ((blnCladRight | strPriceCategory == "Classic Series") & blnRightOutswing)))
			{
				// Example: a left door with Clad Profile "Yes" and Operation "Outswing" clears the
				// flag even if the right door is neither.
				blnDoorMullCharge = false;
			}
			// The attribute price is looked up for any mull type except the single-space no-charge
			// value. A "Door" type is skipped when no door mull charge applies.
			if (strMullType != " " & !(strMullType == "Door" & !blnDoorMullCharge))
			{
				// The attribute row is keyed by the mull type name in table "305". For example,
				// "Casement" reads the casement row; a "Door" type with no door charge leaves
				// fltAttrPrice at 0.
				fltAttrPrice = oCommon.LookupPricingAttr(strMullType, "305", "-", "-", (int)Math.Round(fltPriceLevel));
			}
			if (blnFSCBox | blnFSCBoxTransom)
			{
				if (blnFieldMull)
				{
					// FSC field mulls are charged per foot, with 0.042 ft added to the height. For
					// example, 7 ft charges 7.042 units of the table price. fltHeightFt is 0 for
					// horizontal calls, leaving only the 0.042 part.
					fltAttrPrice = (float)(fltAttrPrice * (fltHeightFt + 0.042));
				}
			}
			// When both sides are hung windows with transoms, the "DH" charge is added on top of
			// whatever type was chosen.
			if (blnDHCheckLeft & blnDHCheckRight & blnSawtoothLeft & blnSawtoothRight)
			{
				// The check and sawtooth flags come only from the vertical scan, so this added
				// charge applies only on vertical calls.
				fltDHPrice = oCommon.LookupPricingAttr("DH", "305", "-", "-", (int)Math.Round(fltPriceLevel));
				fltAttrPrice += fltDHPrice;
			}
			// The category copy is the key of the dimension tables 41 to 44; with no series
			// matched it is empty.
			strPriceCategoryToUse = strPriceCategory;
			// VistaLuxe replaces the attribute price with a per-foot rate times the mull length.
			// For example, 5 ft at a rate of 10 gives 50.
			if (strMullType == "VistaLuxe")
			{
				fltAttrPrice = oCommon.LookupPricingAttr("VistaLuxe", "305", "-", "-", (int)Math.Round(fltPriceLevel));
				if (strWhichWay == "Horizontal")
				{
					fltAttrPrice *= fltWidthFt;
				}
				else if (strWhichWay == "Vertical")
				{
					fltAttrPrice *= fltHeightFt;
				}
			}

			// Spread and steel stiffener options on non-vinyl, non-Vivante lines are priced from
			// the dimension tables by length band.
			if ((blnSpreadMull | blnStdStruct) & !blnVinyl & !blnVivante)
			{
				// Length follows the call's direction, so a wrong-direction call has length 0
				// here.
				if (strWhichWay == "Horizontal")
				{
					fltLengthFt = fltWidthFt;
				}
				else if (strWhichWay == "Vertical")
				{
					fltLengthFt = fltHeightFt;
				}
				// A length of 0, such as from the wrong-direction call, takes neither band and
				// leaves fltDimPrice at 0.
				if (fltLengthFt <= 6f & fltLengthFt > 0f)
				{
					// The Magnum flags from all four sides are tested, but only the two sides of
					// this call's direction can be true.
					if (!blnMagnumBottom & !blnMagnumTop & !blnMagnumLeft & !blnMagnumRight)
					{
						// Up to 6 ft the table price is flat, not multiplied by length. Magnum
						// sides use table 42 instead of 41.
						fltDimPrice = DataAccess.LookupPricingDim(strPriceCategoryToUse, "41", fltMPWidth, 0f, ref htReturnCode, (int)Math.Round(fltPriceLevel));
					}
					else
					{
						fltDimPrice = DataAccess.LookupPricingDim(strPriceCategoryToUse, "42", fltMPWidth, 0f, ref htReturnCode, (int)Math.Round(fltPriceLevel));
					}
				}
				else if (fltLengthFt > 6f)
				{
					// Over 6 ft the tables are per foot. Plain sides use 43, Magnum 44. Door sides
					// without a door charge get no table price, and the multiply leaves 0.
					if (!blnMagnumBottom & !blnMagnumTop & !blnMagnumLeft & !blnMagnumRight & !blnDoorLeft & !blnDoorRight)
					{
						fltDimPrice = DataAccess.LookupPricingDim(strPriceCategoryToUse, "43", fltMPWidth, 0f, ref htReturnCode, (int)Math.Round(fltPriceLevel));
					}
					else if (blnMagnumBottom | blnMagnumTop | blnMagnumLeft | blnMagnumRight)
					{
						fltDimPrice = DataAccess.LookupPricingDim(strPriceCategoryToUse, "44", fltMPWidth, 0f, ref htReturnCode, (int)Math.Round(fltPriceLevel));
					}
					else if ((blnDoorLeft | blnDoorRight) & blnDoorMullCharge)
					{
						// A door side with a door charge also uses table 43; example: 8 ft at 4.12
						// per foot is 32.96, rounded up to 33.00.
						fltDimPrice = DataAccess.LookupPricingDim(strPriceCategoryToUse, "43", fltMPWidth, 0f, ref htReturnCode, (int)Math.Round(fltPriceLevel));
					}
					fltDimPrice *= fltLengthFt;
					// Rounded up to the next 0.05; for example, 12.31 becomes 12.35.
					fltDimPrice = (float)SharedLibrary.MathHelpers.Round((double)fltDimPrice, 0.05, TormeVex.GeneralMath.RoundDirection.Up);
				}
				// steel stiffener price
				if (blnStdStruct & !blnVinyl & !blnVivante)
				{
					if (strWhichWay == "Horizontal")
					{
						fltLengthFt = fltWidthFt;
					}
					else if (strWhichWay == "Vertical")
					{
						fltLengthFt = fltHeightFt;
					}
					// A zero length (wrong-direction call) skips the steel formula and leaves
					// fltSteelPrice at 0.
					if (fltLengthFt > 0f)
					{
						fltNominalLength = 0f;
						fltAddAmount = 0f;
						fltUICharge = 0f;
						fltMarkup = 0f;
						fltFactor = 0f;
						// Increase starts at 1 but is always replaced by the lookup just below.
						fltIncrease = 1f;
						// Defaults of 0 mean an unrecognised steel size gives no add amount, UI
						// charge, markup or factor. Increase and depth multiplier start at 1.
						if (strPriceCategory == "VistaLuxe Collection")
						{
							// VistaLuxe Collection units read their own increase row; every other
							// category reads "Increase".
							fltIncrease = oCommon.LookupPricingAttr("VistaLuxe Increase", "353", "-", "-", (int)Math.Round(fltPriceLevel));
						}
						else
						{
							fltIncrease = oCommon.LookupPricingAttr("Increase", "353", "-", "-", (int)Math.Round(fltPriceLevel));
						}
						fltDepthMultiplier = 1f;
						// The depth multiplier is read from the answer's display name, but the
						// steel depth variants below are read from its backend name. Both have to
						// carry the depth text.
						if (oMull.CurrentAnswer.DisplayName.Contains("5-1/2\" Depth"))
						{
							fltDepthMultiplier = oCommon.LookupPricingAttr("5-1/2\" Depth Multiplier", "353", "-", "-", (int)Math.Round(fltPriceLevel));
						}
						else if (oMull.CurrentAnswer.DisplayName.Contains("6-1/2\" Depth"))
						{
							fltDepthMultiplier = oCommon.LookupPricingAttr("6-1/2\" Depth Multiplier", "353", "-", "-", (int)Math.Round(fltPriceLevel));
						}
						// 1/4" steel reads all four values from the "1/4" rows; an answer naming
						// neither 1/4" nor 1/2" steel leaves the factor at 0.
						if (oMull.CurrentAnswer.DisplayName.Contains("1/4\" Steel"))
						{
							fltAddAmount = oCommon.LookupPricingAttr("ADDAMOUNT1", "353", "1/4", "-", (int)Math.Round(fltPriceLevel));
							fltUICharge = oCommon.LookupPricingAttr("UICHARGE", "353", "1/4", "-", (int)Math.Round(fltPriceLevel));
							fltMarkup = oCommon.LookupPricingAttr("MARKUP", "353", "1/4", "-", (int)Math.Round(fltPriceLevel));
							fltFactor = oCommon.LookupPricingAttr("FACTOR", "353", "1/4", "-", (int)Math.Round(fltPriceLevel));
						}
						else if (oMull.CurrentAnswer.DisplayName.Contains("1/2\" Steel"))
						{
							// 1/2" steel has its add amount and UI charge split by 3-1/2" and
							// 4-1/2" depth; markup and factor are not.
							if (oMull.CurrentAnswer.BackendName.Contains("3-1/2\" Depth"))
							{
								fltAddAmount = oCommon.LookupPricingAttr("ADDAMOUNT1", "353", "1/2", "3-1/2", (int)Math.Round(fltPriceLevel));
								fltUICharge = oCommon.LookupPricingAttr("UICHARGE", "353", "1/2", "3-1/2", (int)Math.Round(fltPriceLevel));
							}
							else if (oMull.CurrentAnswer.BackendName.Contains("4-1/2\" Depth"))
							{
								fltAddAmount = oCommon.LookupPricingAttr("ADDAMOUNT1", "353", "1/2", "4-1/2", (int)Math.Round(fltPriceLevel));
								fltUICharge = oCommon.LookupPricingAttr("UICHARGE", "353", "1/2", "4-1/2", (int)Math.Round(fltPriceLevel));
							}
							fltMarkup = oCommon.LookupPricingAttr("MARKUP", "353", "1/2", "-", (int)Math.Round(fltPriceLevel));
							fltFactor = oCommon.LookupPricingAttr("FACTOR", "353", "1/2", "-", (int)Math.Round(fltPriceLevel));
						}
						// Nominal length starts as the mull's own size in inches along the call's
						// direction.
						if (strWhichWay == "Horizontal")
						{
							fltNominalLength = oMull.Width;
						}
						if (strWhichWay == "Vertical")
						{
							fltNominalLength = oMull.Height;
						}
						subMullGroup = null;
						// The knee wall info is keyed by mull within the sub mull group of the
						// unit's first window. With no windows the group is null, and the call
						// below receives null.
						if (((ArrayList)oCommon.Windows).Count > 0)
						{
							// Only the first window of the unit is used to find the sub mull
							// group.
							subMullGroup = MullHelpers.GetSMGFromWindow(oCommon.Windows[0]);
						}
						steelKneeWallInfo = CSSharedFunctions.GetSteelKneeWallMullInfo(subMullGroup);
						// The knee wall dictionary is keyed by the mull object itself.
						if (steelKneeWallInfo.ContainsKey(oMull))
						{
							// A steel knee wall mull uses its recorded nominal length in place of
							// the mull's own size.
							fltNominalLength = steelKneeWallInfo[oMull].sNominalLength;
						}
						if (oMull.CurrentAnswer.BackendName.Contains("3-1/2\" Depth") | oMull.CurrentAnswer.BackendName.Contains("5-1/2\" Depth") | oMull.CurrentAnswer.BackendName.Contains("6-1/2\" Depth"))
						{
							// The depth adds to the nominal length in inches: 3.5 for 3-1/2",
							// 5-1/2" and 6-1/2" depths, and 4.5 for 4-1/2".
							fltNominalLength = (float)(fltNominalLength + 3.5);
						}
						else if (oMull.CurrentAnswer.BackendName.Contains("4-1/2\" Depth"))
						{
							fltNominalLength = (float)(fltNominalLength + 4.5);
						}
						// Worked example: nominal 63.5, UI charge 0.5 and add amount 10 give
						// 41.75. Markup 0.2 gives 50.1, a factor of 0.8 gives 62.625, and increase
						// and depth multipliers of 1 leave 62.625.
						if (fltFactor != 0f)
						{
							// A zero factor skips the formula, so no division by zero occurs and
							// the steel price stays 0.
							fltSteelPrice = (fltNominalLength * fltUICharge + fltAddAmount) * (fltMarkup + 1f) / fltFactor * fltIncrease * fltDepthMultiplier;
							// Rounded up to the next 0.1, so 62.625 becomes 62.7.
							fltSteelPrice = (float)SharedLibrary.MathHelpers.Round((double)fltSteelPrice, 0.1, TormeVex.GeneralMath.RoundDirection.Up);
						}
					}
				}
			}
			else if (blnVinyl && (blnSpreadMull | blnMullKit | blnReinforcedMull | blnFieldMull | bln4500))
			{
				if (strWhichWay == "Horizontal")
				{
					fltLengthFt = fltWidthFt;
				}
				else if (strWhichWay == "Vertical")
				{
					fltLengthFt = fltHeightFt;
				}
				// Latitude is checked before Windquest and 4500, so a unit flagged for more than
				// one uses the Latitude rules.
				if (blnLatitude)
				{
					if (blnLatitude & blnSpreadMull & !blnFieldMull)
					{
						// Latitude spread mulls look up by profile width and length together in
						// table 40.
						fltDimPrice = DataAccess.LookupPricingDim("Latitude", "40", fltMPWidth, fltLengthFt, ref htReturnCode, (int)Math.Round(fltPriceLevel));
					}
					else if (blnLatitude & blnReinforcedMull)
					{
						// Reinforced Latitude mulls use table 71 keyed by length in feet only.
						fltDimPrice = DataAccess.LookupPricingDim("Latitude", "71", fltLengthFt, 0f, ref htReturnCode, (int)Math.Round(fltPriceLevel));
					}
					else if (blnLatitude & blnFieldMull)
					{
						if (!blnDoorLeft & !blnDoorRight & !blnDoorTop & !blnDoorBottom & !blnSwingTransomBottom & !blnSwingTransomTop & !blnSwingTransomLeft & !blnSwingTransomRight)
						{
							// Latitude field mulls without doors or swinging transoms use the
							// standard mull cover price per foot, doubled. For example, a rate of
							// 3 over 5 ft gives 30.
							fltDimPrice = DataAccess.LookupPricingDim("Mull Cover", "67", fltMPWidth, 0f, ref htReturnCode, (int)Math.Round(fltPriceLevel));
							fltDimPrice *= fltLengthFt;
							fltDimPrice *= 2f;
						}
						else if (blnDoorLeft | blnDoorRight | blnDoorTop | blnDoorBottom | blnSwingTransomBottom | blnSwingTransomTop | blnSwingTransomLeft | blnSwingTransomRight)
						{
							// With any door or swinging transom beside it, the HP cover is charged
							// per foot, once, not doubled.
							fltDimPrice = DataAccess.LookupPricingDim("Mull Cover HP", "67", fltMPWidth, 0f, ref htReturnCode, (int)Math.Round(fltPriceLevel));
							fltDimPrice *= fltLengthFt;
						}
						// Rounded up to the next 0.05; for example, 30.02 becomes 30.05.
						fltDimPrice = (float)SharedLibrary.MathHelpers.Round((double)fltDimPrice, 0.05, TormeVex.GeneralMath.RoundDirection.Up);
					}
				}
				else if (blnWindquest)
				{
					// Non-kit, non-reinforced Windquest mulls use table 40 with length as the
					// second key; only the kit branch below rounds.
					if (blnWindquest & !blnMullKit & !blnReinforcedMull)
					{
						fltDimPrice = DataAccess.LookupPricingDim("Windquest", "40", 0f, fltLengthFt, ref htReturnCode, (int)Math.Round(fltPriceLevel));
					}
					else if (blnWindquest & blnReinforcedMull)
					{
						fltDimPrice = DataAccess.LookupPricingDim("Windquest", "65", fltLengthFt, 0f, ref htReturnCode, (int)Math.Round(fltPriceLevel));
					}
					else if (blnMullKit)
					{
						// fltMPWidth is 0 for options not listed at the profile width step. A zero
						// width switches to the "Windquest0" per-foot rate times length.
						if (fltMPWidth != 0f)
						{
							fltDimPrice = DataAccess.LookupPricingDim("Windquest", "46", fltLengthFt, 0f, ref htReturnCode, (int)Math.Round(fltPriceLevel));
						}
						else if (fltMPWidth == 0f)
						{
							// Example: a Windquest0 rate of 2.5 over 5 ft gives 12.5, then rounds
							// up to 12.5.
							fltDimPrice = DataAccess.LookupPricingDim("Windquest0", "46", 0f, 0f, ref htReturnCode, (int)Math.Round(fltPriceLevel));
							fltDimPrice *= fltLengthFt;
						}
						fltDimPrice = (float)SharedLibrary.MathHelpers.Round((double)fltDimPrice, 0.05, TormeVex.GeneralMath.RoundDirection.Up);
					}
				}
				else if (bln4500)
				{
					// "-" marks an unused slot. Only slots changed from "-" below are looked up.
					strMullCategory = "-";
					strItem = "-";
					strEachUnit = "-";
					strFootUnit = "-";
					strFootItem = "-";
					strExtExofol = "-";
					strIntExofol = "-";
					strEachItem = "-";
					fltFootPrice = 0f;
					fltEachPrice = 0f;
					// Factory mulls are checked before field mulls; a mull that is neither leaves
					// every slot "-" and the 4500 total at 0.
					if (blnFactoryMull)
					{
						strMullCategory = "Factory Mull";
						// An integral mull only gets an each charge when a window reported the
						// 4500 integral mull charge.
						if (blnIntegralMull & blnInteg)
						{
							strEachItem = "Integral Mull";
							strEachUnit = "EACH";
						}
						else if (blnIntegralReinforced)
						{
							strFootItem = "Integral Mull-Reinforced";
							strFootUnit = "FOOT";
							strEachItem = "Integral Mull-Reinforced";
							strEachUnit = "EACH";
						}
						else if (blnHConnector)
						{
							strEachItem = "H Connector";
							strFootItem = "H Connector";
							strEachUnit = "EACH";
							strFootUnit = "FOOT";
						}
						else if (blnExpansionJoint)
						{
							strFootItem = "Expansion Joint";
							strFootUnit = "FOOT";
						}
						else if (blnStructMull)
						{
							strEachItem = "Structural Mull";
							strFootItem = "Structural Mull";
							strEachUnit = "EACH";
							strFootUnit = "FOOT";
						}
						else if (blnFlush)
						{
							strEachItem = "Flush Mull";
							strFootItem = "Flush Mull";
							strEachUnit = "EACH";
							strFootUnit = "FOOT";
						}
						else if (blnV707Struct)
						{
							strEachItem = "V707 Mull";
							strFootItem = "V707 Mull";
							strEachUnit = "EACH";
							strFootUnit = "FOOT";
						}
						// Exofol is added only when some factory mull item was chosen. It forces
						// the FOOT unit, so Exofol is always charged per foot.
						if (strEachItem != "-" | strFootItem != "-")
						{
							if (bDGETop | bDGEBottom | bDGELeft | bDGERight)
							{
								strExtExofol = "Exofol";
								strFootUnit = "FOOT";
							}
							if (bDGITop | bDGIBottom | bDGILeft | bDGIRight)
							{
								strIntExofol = "Exofol";
								strFootUnit = "FOOT";
							}
						}
					}
					else if (blnFieldMull)
					{
						// Field mulls use only per-foot items; no each item is chosen here.
						strMullCategory = "Field Mull";
						// FSC field mulls skip the generic item list and take an FSC item name
						// below instead.
						if (!(blnFSCBox | blnFSCBoxTransom))
						{
							if (blnHConnector)
							{
								strFootItem = "H Connector";
								strFootUnit = "FOOT";
							}
							else if (blnExpansionJoint)
							{
								strFootItem = "Expansion Joint";
								strFootUnit = "FOOT";
							}
							else if (blnStructMull)
							{
								strFootItem = "Structural Mull";
								strFootUnit = "FOOT";
							}
							else if (blnFlush)
							{
								strFootItem = "Flush Mull";
								strFootUnit = "FOOT";
							}
							else if (blnV707Struct)
							{
								strFootItem = "V707 Mull";
								strFootUnit = "FOOT";
							}
							if (bDGETop | bDGEBottom | bDGELeft | bDGERight)
							{
								strExtExofol = "Exofol";
								strFootUnit = "FOOT";
							}
							if (bDGITop | bDGIBottom | bDGILeft | bDGIRight)
							{
								strIntExofol = "Exofol";
								strFootUnit = "FOOT";
							}
						}
						if (blnFSCBox | blnFSCBoxTransom)
						{
							// These are separate ifs, so the last set flag wins: Ext-None over
							// Ext-Int over white base.
							if (bFSCBaseWhite)
							{
								strFootItem = "FSC Base Color Mull";
							}
							if (bFSCExtIntColor)
							{
								strFootItem = "FSC Ext-Int Color Mull";
							}
							if (bFSCExtNoneColor)
							{
								strFootItem = "FSC Ext-Base Color Mull";
							}
							// FSC forces the FOOT unit even when no FSC colour flag was set, in
							// which case the foot item stays "-" and is not looked up.
							strFootUnit = "FOOT";
						}
						// "-" holds no "FSC", so a field mull with no item also reaches this
						// check. The Exofol flags can be raised here a second time; the result is
						// the same.
						if (!strFootItem.Contains("FSC"))
						{
							if (bDGETop | bDGEBottom | bDGELeft | bDGERight)
							{
								strExtExofol = "Exofol";
								strFootUnit = "FOOT";
							}
							if (bDGITop | bDGIBottom | bDGILeft | bDGIRight)
							{
								strIntExofol = "Exofol";
								strFootUnit = "FOOT";
							}
						}
					}
					// The each price is flat. The foot price below is multiplied by fltLengthFt,
					// which is 0 when called for the other direction.
					if (strEachItem != "-")
					{
						strItem = strEachItem;
						// The 602 table is keyed by mull category, item name and unit (EACH or
						// FOOT).
						fltEachPrice = oCommon.LookupPricingAttr(strMullCategory, "602", strItem, strEachUnit, (int)Math.Round(fltPriceLevel));
					}
					if (strFootItem != "-")
					{
						strItem = strFootItem;
						fltFootPrice = oCommon.LookupPricingAttr(strMullCategory, "602", strItem, strFootUnit, (int)Math.Round(fltPriceLevel));
						if (strFootItem.Contains("FSC"))
						{
							// FSC items add 0.042 ft to the length, matching the vertical FSC
							// attribute charge above.
							fltFootPrice = (float)(fltFootPrice * (fltLengthFt + 0.042));
						}
						else
						{
							fltFootPrice *= fltLengthFt;
						}
					}
					if (strExtExofol == "Exofol")
					{
						// strItem still holds the last looked-up item (the foot item if there was
						// one). A field flush mull therefore uses its own Exofol item, and every
						// other case uses plain "Exofol".
						if (!(strMullCategory == "Field Mull" & strItem == "Flush Mull"))
						{
							strItem = strExtExofol;
						}
						else if (strMullCategory == "Field Mull" & strItem == "Flush Mull")
						{
							strItem = "Flush Mull Exofol";
						}
						// The Exofol row uses strFootUnit, which is FOOT whenever an Exofol flag
						// was raised.
						fltExtExofolPrice = oCommon.LookupPricingAttr(strMullCategory, "602", strItem, strFootUnit, (int)Math.Round(fltPriceLevel));
						fltExtExofolPrice *= fltLengthFt;
					}
					if (strIntExofol == "Exofol")
					{
						// After the exterior step strItem may already be "Exofol", so a field
						// flush mull with both films only gets "Flush Mull Exofol" for the
						// exterior.
						if (!(strMullCategory == "Field Mull" & strItem == "Flush Mull"))
						{
							strItem = strIntExofol;
						}
						else if (strMullCategory == "Field Mull" & strItem == "Flush Mull")
						{
							strItem = "Flush Mull Exofol";
						}
						fltIntExofolPrice = oCommon.LookupPricingAttr(strMullCategory, "602", strItem, strFootUnit, (int)Math.Round(fltPriceLevel));
						fltIntExofolPrice *= fltLengthFt;
					}
					// The 4500 total is the flat each price plus the per-foot item and Exofol
					// charges. For example, 20 + 4×5 + 2×5 + 0 = 50 for a 5 ft mull.
					fltMullPrice = fltEachPrice + fltFootPrice + fltExtExofolPrice + fltIntExofolPrice;
				}
			}
			if (bln4500)
			{
				// This runs after the 4500 total and can replace it for integral mulls.
				if (blnIntegralMull)
				{
					// bOW3F, bDoubleWGA and bGSD19D850 are never set in this method, so only
					// blnInteg keeps the full integral mull price here.
					if (bOW3F & bOW3F5 & bDoubleWGA & bGSD19D850 | blnInteg)
					{
						// keep the integral mull price
					}
					else if (bDGEBottom | bDGETop | bDGELeft | bDGERight | (bDGIBottom | bDGITop | bDGILeft | bDGIRight))
					{
						// Without the integral charge, only the Exofol film charges are kept, and
						// with no film the integral mull is free.
						fltMullPrice = fltExtExofolPrice + fltIntExofolPrice;
					}
					else
					{
						fltMullPrice = 0f;
					}
				}
			}
			// For mulled panels each part is charged only if its question is visible, has a
			// visible current answer and holds the expected backend value. A missing question
			// counts as not included.
			if (blnMulledPanel)
			{
				blnIncludeMullKit = false;
				blnIncludeSteel = false;
				blnIncludeSteelHardware = false;
				blnIncludeCasing = false;
				// The question is fetched by name from the selected option's questions; a missing
				// one gives null, which the test below treats as not included.
				qIncludeMullKit = oMull.QuestionsForSelectedOption["Include Mull Kit For This Mull"];
				// && stops at the first false test, so properties of a missing question or answer
				// are not read. The kit question expects "Specify"; the others expect "Yes".
				if (qIncludeMullKit != null && qIncludeMullKit.Visible && qIncludeMullKit.CurrentAnswer != null && qIncludeMullKit.CurrentAnswer.Visible && qIncludeMullKit.CurrentAnswerBackendName == "Specify")
				{
					blnIncludeMullKit = true;
				}
				qIncludeSteel = oMull.QuestionsForSelectedOption["Include Steel Stiffener"];
				if (qIncludeSteel != null && qIncludeSteel.Visible && qIncludeSteel.CurrentAnswer != null && qIncludeSteel.CurrentAnswer.Visible && qIncludeSteel.CurrentAnswerBackendName == "Yes")
				{
					blnIncludeSteel = true;
				}
				qIncludeHardware = oMull.QuestionsForSelectedOption["Include Steel Stiffener Hardware"];
				if (qIncludeHardware != null && qIncludeHardware.Visible && qIncludeHardware.CurrentAnswer != null && qIncludeHardware.CurrentAnswer.Visible && qIncludeHardware.CurrentAnswerBackendName == "Yes")
				{
					blnIncludeSteelHardware = true;
				}
				qIncludeCasing = oMull.QuestionsForSelectedOption["Include Mull Casing/Cover"];
				if (qIncludeCasing != null && qIncludeCasing.Visible && qIncludeCasing.CurrentAnswer != null && qIncludeCasing.CurrentAnswer.Visible && qIncludeCasing.CurrentAnswerBackendName == "Yes")
				{
					blnIncludeCasing = true;
				}
				// Clearing steel here must stay ahead of the non-vinyl total, which adds
				// fltSteelPrice and fltSteelHardwarePrice.
				if (!blnIncludeSteel)
				{
					fltSteelHardwarePrice = 0f;
					fltSteelPrice = 0f;
				}
				// Hardware alone is charged only when steel itself is not, and only on the call
				// whose direction matches the mull's orientation, so it is counted once.
				if ((blnIncludeSteelHardware & !blnIncludeSteel) && ((strWhichWay == "Vertical" & oMull.MullOrientation == MullOrientations.Vertical) | (strWhichWay == "Horizontal" & oMull.MullOrientation == MullOrientations.Horizontal)))
				{
					// The hardware price is a single flat row in table "353", not scaled by
					// length.
					fltSteelHardwarePrice = oCommon.LookupPricingAttr("Steel Hardware", "353", "-", "-", (int)Math.Round(fltPriceLevel));
				}
				// Without casing the attribute and dimension prices are dropped, so any total
				// built from them below becomes 0.
				if (!blnIncludeCasing)
				{
					fltAttrPrice = 0f;
					fltDimPrice = 0f;
				}
			}
			// From here on later rules overwrite fltMullPrice: Forgent, FSC, corner, Vivante, the
			// Forgent V707 and reinforced tables, then the no-filler multiplier last. Order sets
			// which rule wins.
			if (blnVinyl & !bln4500 & !blnForgent)
			{
				// A standard or flush factory vinyl mull is the flat attribute price. Spread, kit,
				// reinforced and field mulls take the dimension price.
				if ((blnStdMull | blnFlushMull) & !blnFieldMull)
				{
					// Example: a standard factory vinyl mull with an attribute price of 25 totals
					// 25.
					fltMullPrice = fltAttrPrice;
				}
				else if (blnSpreadMull | blnMullKit | blnReinforcedMull | blnFieldMull)
				{
					// Spread, kit, reinforced and field vinyl mulls take the dimension price as
					// the whole total.
					fltMullPrice = fltDimPrice;
				}
			}
			else if (!blnVinyl)
			{
				// On non-vinyl units, options other than standard, spread and steel stiffener
				// leave fltMullPrice as it stands, which is 0 here.
				if (blnStdMull)
				{
					fltMullPrice = fltAttrPrice;
				}
				else if (blnSpreadMull)
				{
					// Spread mulls add the attribute and dimension prices; for example, 25 + 33 =
					// 58.
					fltMullPrice = fltAttrPrice + fltDimPrice;
				}
				else if (blnStdStruct)
				{
					// The steel stiffener total joins the table price, hardware, steel and any
					// attribute charge.
					fltMullPrice = fltDimPrice + fltSteelHardwarePrice + fltSteelPrice + fltAttrPrice;
				}
			}
			// & binds before |, so any Forgent mull that is not vinyl type, or is narrow or
			// reinforced 1/2", falls back to the attribute price. So does a flush mull that is not
			// the first Forgent flush mull.
			if (blnForgent && ((blnFlushMull & !IsFirstForgentFlushMull(oCommon, oMull)) | !blnVinylType | blnFixed1078 | blnF1078))
			{
				// & is non-short-circuit inside the parentheses, so IsFirstForgentFlushMull is
				// called for every Forgent mull that reaches this test.
				fltMullPrice = fltAttrPrice;
			}
			// Vertical FSC field mulls use the per-foot attribute price computed earlier,
			// replacing any 4500 item total.
			if ((blnFSCBox | blnFSCBoxTransom) && blnFieldMull && strWhichWay == "Vertical")
			{
				fltMullPrice = fltAttrPrice;
			}
			// This rule replaces the total with the attribute price plus any corner surcharge,
			// only for Ultra or VistaLuxe corners.
			if ((strPriceCategory == "Ultra Series" | strPriceCategory == "VistaLuxe Collection") & (blnBoxedCornerMull | blnBoxedCornerPost | blnMiteredCornerWithoutPost | blnMiteredCornerWithPost))
			{
				// Only exactly 90 degrees avoids the surcharge. 0 from a missing angle and custom
				// angles both pay it.
				if (fltCornerAngle != 90f)
				{
					fltCornerAnglePrice = oCommon.LookupPricingAttr("CornerAngle", "305", "-", "-", (int)Math.Round(fltPriceLevel));
				}
				// Example: attribute 40 and a 135 degree angle with a surcharge of 15 give 55; at
				// 90 degrees the surcharge stays 0 and the total is 40.
				fltMullPrice = fltAttrPrice + fltCornerAnglePrice;
			}
			if (blnVivante)
			{
				// For Vivante the earlier result is replaced with the table price for the option,
				// plus casing per foot scaled by vivanteMargin. Spread, steel and reinforced
				// options without a listed price keep the earlier value before the casing is
				// added.
				fltCostMultiplier = oCommon.LookupPricingAttr("Mulls Cost Multiplier", "1667", "-", "-", (int)Math.Round(fltPriceLevel));
				// Spread mulls take the "Standard Mull" row; kit and other options keep the
				// earlier result before the casing is added.
				if (blnStdMull | blnSpreadMull)
				{
					fltMullPrice = oCommon.LookupPricingAttr("Standard Mull", "1672", "-", "-", (int)Math.Round(fltPriceLevel));
				}
				else if (blnStdStruct | blnReinforcedMull)
				{
					fltMullPrice = oCommon.LookupPricingAttr("Impact", "1672", "-", "-", (int)Math.Round(fltPriceLevel));
				}
				fltMullWidthFt = oMull.Width / 12f;
				fltMullHeightFt = oMull.Height / 12f;
				if (strWhichWay == "Horizontal")
				{
					// Example: a 4 ft mull with a casing rate of 5 and a margin of 1.2 adds 24.
					fltMullPrice += fltMullWidthFt * oCommon.LookupPricingAttr("Mull Casing", "1672", "-", "-", (int)Math.Round(fltPriceLevel)) * vivanteMargin;
				}
				if (strWhichWay == "Vertical")
				{
					fltMullPrice += fltMullHeightFt * oCommon.LookupPricingAttr("Mull Casing", "1672", "-", "-", (int)Math.Round(fltPriceLevel)) * vivanteMargin;
				}
				// Rounded up to a whole unit after the cost multiplier; for example, 41.2 becomes
				// 42.
				fltMullPrice = SharedLibrary.MathHelpers.Round(fltMullPrice * fltCostMultiplier, 1f, TormeVex.GeneralMath.RoundDirection.Up);
			}

			//Forgent Mull Pricing
			if (blnForgent & blnV707)
			{
				fltMullWidth = oMull.Width;
				fltMullHeight = oMull.Height;
				// Glastra tables are keyed by 6-inch bands with inclusive top edges. For example,
				// 13 in uses the "18" row and 18 in still uses "18". Past 120 in no row is read,
				// so the earlier price stays.
				if (blnFieldMull & strWhichWay == "Horizontal")
				{
					// Field mulls read the "Field" rows; horizontal calls band by width.
					if (blnGlastraExt)
					{
						// Example: a 100 in mull falls in the band above 96 and up to 102, reading
						// the "102" row.
						if (fltMullWidth <= 12f) fltMullPrice = oCommon.LookupPricingAttr("Glastra", "305", "Field", "12", (int)Math.Round(fltPriceLevel));
						else if (fltMullWidth > 12f & fltMullWidth <= 18f) fltMullPrice = oCommon.LookupPricingAttr("Glastra", "305", "Field", "18", (int)Math.Round(fltPriceLevel));
						else if (fltMullWidth > 18f & fltMullWidth <= 24f) fltMullPrice = oCommon.LookupPricingAttr("Glastra", "305", "Field", "24", (int)Math.Round(fltPriceLevel));
						else if (fltMullWidth > 24f & fltMullWidth <= 30f) fltMullPrice = oCommon.LookupPricingAttr("Glastra", "305", "Field", "30", (int)Math.Round(fltPriceLevel));
						else if (fltMullWidth > 30f & fltMullWidth <= 36f) fltMullPrice = oCommon.LookupPricingAttr("Glastra", "305", "Field", "36", (int)Math.Round(fltPriceLevel));
						else if (fltMullWidth > 36f & fltMullWidth <= 42f) fltMullPrice = oCommon.LookupPricingAttr("Glastra", "305", "Field", "42", (int)Math.Round(fltPriceLevel));
						else if (fltMullWidth > 42f & fltMullWidth <= 48f) fltMullPrice = oCommon.LookupPricingAttr("Glastra", "305", "Field", "48", (int)Math.Round(fltPriceLevel));
						else if (fltMullWidth > 48f & fltMullWidth <= 54f) fltMullPrice = oCommon.LookupPricingAttr("Glastra", "305", "Field", "54", (int)Math.Round(fltPriceLevel));
						else if (fltMullWidth > 54f & fltMullWidth <= 60f) fltMullPrice = oCommon.LookupPricingAttr("Glastra", "305", "Field", "60", (int)Math.Round(fltPriceLevel));
						else if (fltMullWidth > 60f & fltMullWidth <= 66f) fltMullPrice = oCommon.LookupPricingAttr("Glastra", "305", "Field", "66", (int)Math.Round(fltPriceLevel));
						else if (fltMullWidth > 66f & fltMullWidth <= 72f) fltMullPrice = oCommon.LookupPricingAttr("Glastra", "305", "Field", "72", (int)Math.Round(fltPriceLevel));
						else if (fltMullWidth > 72f & fltMullWidth <= 78f) fltMullPrice = oCommon.LookupPricingAttr("Glastra", "305", "Field", "78", (int)Math.Round(fltPriceLevel));
						else if (fltMullWidth > 78f & fltMullWidth <= 84f) fltMullPrice = oCommon.LookupPricingAttr("Glastra", "305", "Field", "84", (int)Math.Round(fltPriceLevel));
						else if (fltMullWidth > 84f & fltMullWidth <= 90f) fltMullPrice = oCommon.LookupPricingAttr("Glastra", "305", "Field", "90", (int)Math.Round(fltPriceLevel));
						else if (fltMullWidth > 90f & fltMullWidth <= 96f) fltMullPrice = oCommon.LookupPricingAttr("Glastra", "305", "Field", "96", (int)Math.Round(fltPriceLevel));
						else if (fltMullWidth > 96f & fltMullWidth <= 102f) fltMullPrice = oCommon.LookupPricingAttr("Glastra", "305", "Field", "102", (int)Math.Round(fltPriceLevel));
						else if (fltMullWidth > 102f & fltMullWidth <= 108f) fltMullPrice = oCommon.LookupPricingAttr("Glastra", "305", "Field", "108", (int)Math.Round(fltPriceLevel));
						else if (fltMullWidth > 108f & fltMullWidth <= 114f) fltMullPrice = oCommon.LookupPricingAttr("Glastra", "305", "Field", "114", (int)Math.Round(fltPriceLevel));
						else if (fltMullWidth > 114f & fltMullWidth <= 120f) fltMullPrice = oCommon.LookupPricingAttr("Glastra", "305", "Field", "120", (int)Math.Round(fltPriceLevel));
					}
					// With both the extruded and wood Glastra flags set, the wood table runs
					// second and wins.
					if (blnGlastraWood)
					{
						if (fltMullWidth <= 12f) fltMullPrice = oCommon.LookupPricingAttr("GlastraWood", "305", "Field", "12", (int)Math.Round(fltPriceLevel));
						else if (fltMullWidth > 12f & fltMullWidth <= 18f) fltMullPrice = oCommon.LookupPricingAttr("GlastraWood", "305", "Field", "18", (int)Math.Round(fltPriceLevel));
						else if (fltMullWidth > 18f & fltMullWidth <= 24f) fltMullPrice = oCommon.LookupPricingAttr("GlastraWood", "305", "Field", "24", (int)Math.Round(fltPriceLevel));
						else if (fltMullWidth > 24f & fltMullWidth <= 30f) fltMullPrice = oCommon.LookupPricingAttr("GlastraWood", "305", "Field", "30", (int)Math.Round(fltPriceLevel));
						else if (fltMullWidth > 30f & fltMullWidth <= 36f) fltMullPrice = oCommon.LookupPricingAttr("GlastraWood", "305", "Field", "36", (int)Math.Round(fltPriceLevel));
						else if (fltMullWidth > 36f & fltMullWidth <= 42f) fltMullPrice = oCommon.LookupPricingAttr("GlastraWood", "305", "Field", "42", (int)Math.Round(fltPriceLevel));
						else if (fltMullWidth > 42f & fltMullWidth <= 48f) fltMullPrice = oCommon.LookupPricingAttr("GlastraWood", "305", "Field", "48", (int)Math.Round(fltPriceLevel));
						else if (fltMullWidth > 48f & fltMullWidth <= 54f) fltMullPrice = oCommon.LookupPricingAttr("GlastraWood", "305", "Field", "54", (int)Math.Round(fltPriceLevel));
						else if (fltMullWidth > 54f & fltMullWidth <= 60f) fltMullPrice = oCommon.LookupPricingAttr("GlastraWood", "305", "Field", "60", (int)Math.Round(fltPriceLevel));
						else if (fltMullWidth > 60f & fltMullWidth <= 66f) fltMullPrice = oCommon.LookupPricingAttr("GlastraWood", "305", "Field", "66", (int)Math.Round(fltPriceLevel));
						else if (fltMullWidth > 66f & fltMullWidth <= 72f) fltMullPrice = oCommon.LookupPricingAttr("GlastraWood", "305", "Field", "72", (int)Math.Round(fltPriceLevel));
						else if (fltMullWidth > 72f & fltMullWidth <= 78f) fltMullPrice = oCommon.LookupPricingAttr("GlastraWood", "305", "Field", "78", (int)Math.Round(fltPriceLevel));
						else if (fltMullWidth > 78f & fltMullWidth <= 84f) fltMullPrice = oCommon.LookupPricingAttr("GlastraWood", "305", "Field", "84", (int)Math.Round(fltPriceLevel));
						else if (fltMullWidth > 84f & fltMullWidth <= 90f) fltMullPrice = oCommon.LookupPricingAttr("GlastraWood", "305", "Field", "90", (int)Math.Round(fltPriceLevel));
						else if (fltMullWidth > 90f & fltMullWidth <= 96f) fltMullPrice = oCommon.LookupPricingAttr("GlastraWood", "305", "Field", "96", (int)Math.Round(fltPriceLevel));
						else if (fltMullWidth > 96f & fltMullWidth <= 102f) fltMullPrice = oCommon.LookupPricingAttr("GlastraWood", "305", "Field", "102", (int)Math.Round(fltPriceLevel));
						else if (fltMullWidth > 102f & fltMullWidth <= 108f) fltMullPrice = oCommon.LookupPricingAttr("GlastraWood", "305", "Field", "108", (int)Math.Round(fltPriceLevel));
						else if (fltMullWidth > 108f & fltMullWidth <= 114f) fltMullPrice = oCommon.LookupPricingAttr("GlastraWood", "305", "Field", "114", (int)Math.Round(fltPriceLevel));
						else if (fltMullWidth > 114f & fltMullWidth <= 120f) fltMullPrice = oCommon.LookupPricingAttr("GlastraWood", "305", "Field", "120", (int)Math.Round(fltPriceLevel));
					}
				}
				// Vertical field mulls band by height with the same 6-inch rows as the horizontal
				// ones.
				if (blnFieldMull & strWhichWay == "Vertical")
				{
					if (blnGlastraExt)
					{
						// Example: a 60 in height reads the "60" row because the top edge of each
						// band is inclusive.
						if (fltMullHeight <= 12f) fltMullPrice = oCommon.LookupPricingAttr("Glastra", "305", "Field", "12", (int)Math.Round(fltPriceLevel));
						else if (fltMullHeight > 12f & fltMullHeight <= 18f) fltMullPrice = oCommon.LookupPricingAttr("Glastra", "305", "Field", "18", (int)Math.Round(fltPriceLevel));
						else if (fltMullHeight > 18f & fltMullHeight <= 24f) fltMullPrice = oCommon.LookupPricingAttr("Glastra", "305", "Field", "24", (int)Math.Round(fltPriceLevel));
						else if (fltMullHeight > 24f & fltMullHeight <= 30f) fltMullPrice = oCommon.LookupPricingAttr("Glastra", "305", "Field", "30", (int)Math.Round(fltPriceLevel));
						else if (fltMullHeight > 30f & fltMullHeight <= 36f) fltMullPrice = oCommon.LookupPricingAttr("Glastra", "305", "Field", "36", (int)Math.Round(fltPriceLevel));
						else if (fltMullHeight > 36f & fltMullHeight <= 42f) fltMullPrice = oCommon.LookupPricingAttr("Glastra", "305", "Field", "42", (int)Math.Round(fltPriceLevel));
						else if (fltMullHeight > 42f & fltMullHeight <= 48f) fltMullPrice = oCommon.LookupPricingAttr("Glastra", "305", "Field", "48", (int)Math.Round(fltPriceLevel));
						else if (fltMullHeight > 48f & fltMullHeight <= 54f) fltMullPrice = oCommon.LookupPricingAttr("Glastra", "305", "Field", "54", (int)Math.Round(fltPriceLevel));
						else if (fltMullHeight > 54f & fltMullHeight <= 60f) fltMullPrice = oCommon.LookupPricingAttr("Glastra", "305", "Field", "60", (int)Math.Round(fltPriceLevel));
						else if (fltMullHeight > 60f & fltMullHeight <= 66f) fltMullPrice = oCommon.LookupPricingAttr("Glastra", "305", "Field", "66", (int)Math.Round(fltPriceLevel));
						else if (fltMullHeight > 66f & fltMullHeight <= 72f) fltMullPrice = oCommon.LookupPricingAttr("Glastra", "305", "Field", "72", (int)Math.Round(fltPriceLevel));
						else if (fltMullHeight > 72f & fltMullHeight <= 78f) fltMullPrice = oCommon.LookupPricingAttr("Glastra", "305", "Field", "78", (int)Math.Round(fltPriceLevel));
						else if (fltMullHeight > 78f & fltMullHeight <= 84f) fltMullPrice = oCommon.LookupPricingAttr("Glastra", "305", "Field", "84", (int)Math.Round(fltPriceLevel));
						else if (fltMullHeight > 84f & fltMullHeight <= 90f) fltMullPrice = oCommon.LookupPricingAttr("Glastra", "305", "Field", "90", (int)Math.Round(fltPriceLevel));
						else if (fltMullHeight > 90f & fltMullHeight <= 96f) fltMullPrice = oCommon.LookupPricingAttr("Glastra", "305", "Field", "96", (int)Math.Round(fltPriceLevel));
						else if (fltMullHeight > 96f & fltMullHeight <= 102f) fltMullPrice = oCommon.LookupPricingAttr("Glastra", "305", "Field", "102", (int)Math.Round(fltPriceLevel));
						else if (fltMullHeight > 102f & fltMullHeight <= 108f) fltMullPrice = oCommon.LookupPricingAttr("Glastra", "305", "Field", "108", (int)Math.Round(fltPriceLevel));
						else if (fltMullHeight > 108f & fltMullHeight <= 114f) fltMullPrice = oCommon.LookupPricingAttr("Glastra", "305", "Field", "114", (int)Math.Round(fltPriceLevel));
						else if (fltMullHeight > 114f & fltMullHeight <= 120f) fltMullPrice = oCommon.LookupPricingAttr("Glastra", "305", "Field", "120", (int)Math.Round(fltPriceLevel));
					}
					// The wood table runs after the extruded table, so with both Glastra flags set
					// the wood price wins.
					if (blnGlastraWood)
					{
						if (fltMullHeight <= 12f) fltMullPrice = oCommon.LookupPricingAttr("GlastraWood", "305", "Field", "12", (int)Math.Round(fltPriceLevel));
						else if (fltMullHeight > 12f & fltMullHeight <= 18f) fltMullPrice = oCommon.LookupPricingAttr("GlastraWood", "305", "Field", "18", (int)Math.Round(fltPriceLevel));
						else if (fltMullHeight > 18f & fltMullHeight <= 24f) fltMullPrice = oCommon.LookupPricingAttr("GlastraWood", "305", "Field", "24", (int)Math.Round(fltPriceLevel));
						else if (fltMullHeight > 24f & fltMullHeight <= 30f) fltMullPrice = oCommon.LookupPricingAttr("GlastraWood", "305", "Field", "30", (int)Math.Round(fltPriceLevel));
						else if (fltMullHeight > 30f & fltMullHeight <= 36f) fltMullPrice = oCommon.LookupPricingAttr("GlastraWood", "305", "Field", "36", (int)Math.Round(fltPriceLevel));
						else if (fltMullHeight > 36f & fltMullHeight <= 42f) fltMullPrice = oCommon.LookupPricingAttr("GlastraWood", "305", "Field", "42", (int)Math.Round(fltPriceLevel));
						else if (fltMullHeight > 42f & fltMullHeight <= 48f) fltMullPrice = oCommon.LookupPricingAttr("GlastraWood", "305", "Field", "48", (int)Math.Round(fltPriceLevel));
						else if (fltMullHeight > 48f & fltMullHeight <= 54f) fltMullPrice = oCommon.LookupPricingAttr("GlastraWood", "305", "Field", "54", (int)Math.Round(fltPriceLevel));
						else if (fltMullHeight > 54f & fltMullHeight <= 60f) fltMullPrice = oCommon.LookupPricingAttr("GlastraWood", "305", "Field", "60", (int)Math.Round(fltPriceLevel));
						else if (fltMullHeight > 60f & fltMullHeight <= 66f) fltMullPrice = oCommon.LookupPricingAttr("GlastraWood", "305", "Field", "66", (int)Math.Round(fltPriceLevel));
						else if (fltMullHeight > 66f & fltMullHeight <= 72f) fltMullPrice = oCommon.LookupPricingAttr("GlastraWood", "305", "Field", "72", (int)Math.Round(fltPriceLevel));
						else if (fltMullHeight > 72f & fltMullHeight <= 78f) fltMullPrice = oCommon.LookupPricingAttr("GlastraWood", "305", "Field", "78", (int)Math.Round(fltPriceLevel));
						else if (fltMullHeight > 78f & fltMullHeight <= 84f) fltMullPrice = oCommon.LookupPricingAttr("GlastraWood", "305", "Field", "84", (int)Math.Round(fltPriceLevel));
						else if (fltMullHeight > 84f & fltMullHeight <= 90f) fltMullPrice = oCommon.LookupPricingAttr("GlastraWood", "305", "Field", "90", (int)Math.Round(fltPriceLevel));
						else if (fltMullHeight > 90f & fltMullHeight <= 96f) fltMullPrice = oCommon.LookupPricingAttr("GlastraWood", "305", "Field", "96", (int)Math.Round(fltPriceLevel));
						else if (fltMullHeight > 96f & fltMullHeight <= 102f) fltMullPrice = oCommon.LookupPricingAttr("GlastraWood", "305", "Field", "102", (int)Math.Round(fltPriceLevel));
						else if (fltMullHeight > 102f & fltMullHeight <= 108f) fltMullPrice = oCommon.LookupPricingAttr("GlastraWood", "305", "Field", "108", (int)Math.Round(fltPriceLevel));
						else if (fltMullHeight > 108f & fltMullHeight <= 114f) fltMullPrice = oCommon.LookupPricingAttr("GlastraWood", "305", "Field", "114", (int)Math.Round(fltPriceLevel));
						else if (fltMullHeight > 114f & fltMullHeight <= 120f) fltMullPrice = oCommon.LookupPricingAttr("GlastraWood", "305", "Field", "120", (int)Math.Round(fltPriceLevel));
					}
				}
				// The Forgent charge is only added for factory mulls on vinyl-type units: band A
				// up to 72 in, B above.
				fltForgentCharge = 0f;
				// Factory mulls read the "Factory" rows, banded the same way as field mulls.
				if (blnFactoryMull & strWhichWay == "Horizontal")
				{
					if (blnGlastraExt)
					{
						// Example: 12 in reads the "12" row and 12.5 in reads "18".
						if (fltMullWidth <= 12f) fltMullPrice = oCommon.LookupPricingAttr("Glastra", "305", "Factory", "12", (int)Math.Round(fltPriceLevel));
						else if (fltMullWidth > 12f & fltMullWidth <= 18f) fltMullPrice = oCommon.LookupPricingAttr("Glastra", "305", "Factory", "18", (int)Math.Round(fltPriceLevel));
						else if (fltMullWidth > 18f & fltMullWidth <= 24f) fltMullPrice = oCommon.LookupPricingAttr("Glastra", "305", "Factory", "24", (int)Math.Round(fltPriceLevel));
						else if (fltMullWidth > 24f & fltMullWidth <= 30f) fltMullPrice = oCommon.LookupPricingAttr("Glastra", "305", "Factory", "30", (int)Math.Round(fltPriceLevel));
						else if (fltMullWidth > 30f & fltMullWidth <= 36f) fltMullPrice = oCommon.LookupPricingAttr("Glastra", "305", "Factory", "36", (int)Math.Round(fltPriceLevel));
						else if (fltMullWidth > 36f & fltMullWidth <= 42f) fltMullPrice = oCommon.LookupPricingAttr("Glastra", "305", "Factory", "42", (int)Math.Round(fltPriceLevel));
						else if (fltMullWidth > 42f & fltMullWidth <= 48f) fltMullPrice = oCommon.LookupPricingAttr("Glastra", "305", "Factory", "48", (int)Math.Round(fltPriceLevel));
						else if (fltMullWidth > 48f & fltMullWidth <= 54f) fltMullPrice = oCommon.LookupPricingAttr("Glastra", "305", "Factory", "54", (int)Math.Round(fltPriceLevel));
						else if (fltMullWidth > 54f & fltMullWidth <= 60f) fltMullPrice = oCommon.LookupPricingAttr("Glastra", "305", "Factory", "60", (int)Math.Round(fltPriceLevel));
						else if (fltMullWidth > 60f & fltMullWidth <= 66f) fltMullPrice = oCommon.LookupPricingAttr("Glastra", "305", "Factory", "66", (int)Math.Round(fltPriceLevel));
						else if (fltMullWidth > 66f & fltMullWidth <= 72f) fltMullPrice = oCommon.LookupPricingAttr("Glastra", "305", "Factory", "72", (int)Math.Round(fltPriceLevel));
						else if (fltMullWidth > 72f & fltMullWidth <= 78f) fltMullPrice = oCommon.LookupPricingAttr("Glastra", "305", "Factory", "78", (int)Math.Round(fltPriceLevel));
						else if (fltMullWidth > 78f & fltMullWidth <= 84f) fltMullPrice = oCommon.LookupPricingAttr("Glastra", "305", "Factory", "84", (int)Math.Round(fltPriceLevel));
						else if (fltMullWidth > 84f & fltMullWidth <= 90f) fltMullPrice = oCommon.LookupPricingAttr("Glastra", "305", "Factory", "90", (int)Math.Round(fltPriceLevel));
						else if (fltMullWidth > 90f & fltMullWidth <= 96f) fltMullPrice = oCommon.LookupPricingAttr("Glastra", "305", "Factory", "96", (int)Math.Round(fltPriceLevel));
						else if (fltMullWidth > 96f & fltMullWidth <= 102f) fltMullPrice = oCommon.LookupPricingAttr("Glastra", "305", "Factory", "102", (int)Math.Round(fltPriceLevel));
						else if (fltMullWidth > 102f & fltMullWidth <= 108f) fltMullPrice = oCommon.LookupPricingAttr("Glastra", "305", "Factory", "108", (int)Math.Round(fltPriceLevel));
						else if (fltMullWidth > 108f & fltMullWidth <= 114f) fltMullPrice = oCommon.LookupPricingAttr("Glastra", "305", "Factory", "114", (int)Math.Round(fltPriceLevel));
						else if (fltMullWidth > 114f & fltMullWidth <= 120f) fltMullPrice = oCommon.LookupPricingAttr("Glastra", "305", "Factory", "120", (int)Math.Round(fltPriceLevel));
					}
					if (blnGlastraWood)
					{
						if (fltMullWidth <= 12f) fltMullPrice = oCommon.LookupPricingAttr("GlastraWood", "305", "Factory", "12", (int)Math.Round(fltPriceLevel));
						else if (fltMullWidth > 12f & fltMullWidth <= 18f) fltMullPrice = oCommon.LookupPricingAttr("GlastraWood", "305", "Factory", "18", (int)Math.Round(fltPriceLevel));
						else if (fltMullWidth > 18f & fltMullWidth <= 24f) fltMullPrice = oCommon.LookupPricingAttr("GlastraWood", "305", "Factory", "24", (int)Math.Round(fltPriceLevel));
						else if (fltMullWidth > 24f & fltMullWidth <= 30f) fltMullPrice = oCommon.LookupPricingAttr("GlastraWood", "305", "Factory", "30", (int)Math.Round(fltPriceLevel));
						else if (fltMullWidth > 30f & fltMullWidth <= 36f) fltMullPrice = oCommon.LookupPricingAttr("GlastraWood", "305", "Factory", "36", (int)Math.Round(fltPriceLevel));
						else if (fltMullWidth > 36f & fltMullWidth <= 42f) fltMullPrice = oCommon.LookupPricingAttr("GlastraWood", "305", "Factory", "42", (int)Math.Round(fltPriceLevel));
						else if (fltMullWidth > 42f & fltMullWidth <= 48f) fltMullPrice = oCommon.LookupPricingAttr("GlastraWood", "305", "Factory", "48", (int)Math.Round(fltPriceLevel));
						else if (fltMullWidth > 48f & fltMullWidth <= 54f) fltMullPrice = oCommon.LookupPricingAttr("GlastraWood", "305", "Factory", "54", (int)Math.Round(fltPriceLevel));
						else if (fltMullWidth > 54f & fltMullWidth <= 60f) fltMullPrice = oCommon.LookupPricingAttr("GlastraWood", "305", "Factory", "60", (int)Math.Round(fltPriceLevel));
						else if (fltMullWidth > 60f & fltMullWidth <= 66f) fltMullPrice = oCommon.LookupPricingAttr("GlastraWood", "305", "Factory", "66", (int)Math.Round(fltPriceLevel));
						else if (fltMullWidth > 66f & fltMullWidth <= 72f) fltMullPrice = oCommon.LookupPricingAttr("GlastraWood", "305", "Factory", "72", (int)Math.Round(fltPriceLevel));
						else if (fltMullWidth > 72f & fltMullWidth <= 78f) fltMullPrice = oCommon.LookupPricingAttr("GlastraWood", "305", "Factory", "78", (int)Math.Round(fltPriceLevel));
						else if (fltMullWidth > 78f & fltMullWidth <= 84f) fltMullPrice = oCommon.LookupPricingAttr("GlastraWood", "305", "Factory", "84", (int)Math.Round(fltPriceLevel));
						else if (fltMullWidth > 84f & fltMullWidth <= 90f) fltMullPrice = oCommon.LookupPricingAttr("GlastraWood", "305", "Factory", "90", (int)Math.Round(fltPriceLevel));
						else if (fltMullWidth > 90f & fltMullWidth <= 96f) fltMullPrice = oCommon.LookupPricingAttr("GlastraWood", "305", "Factory", "96", (int)Math.Round(fltPriceLevel));
						else if (fltMullWidth > 96f & fltMullWidth <= 102f) fltMullPrice = oCommon.LookupPricingAttr("GlastraWood", "305", "Factory", "102", (int)Math.Round(fltPriceLevel));
						else if (fltMullWidth > 102f & fltMullWidth <= 108f) fltMullPrice = oCommon.LookupPricingAttr("GlastraWood", "305", "Factory", "108", (int)Math.Round(fltPriceLevel));
						else if (fltMullWidth > 108f & fltMullWidth <= 114f) fltMullPrice = oCommon.LookupPricingAttr("GlastraWood", "305", "Factory", "114", (int)Math.Round(fltPriceLevel));
						else if (fltMullWidth > 114f & fltMullWidth <= 120f) fltMullPrice = oCommon.LookupPricingAttr("GlastraWood", "305", "Factory", "120", (int)Math.Round(fltPriceLevel));
					}
					// Example: a 72 in mull reads band A and a 73 in mull reads band B.
					if (blnVinylType)
					{
						if (fltMullWidth <= 72f)
						{
							fltForgentCharge = oCommon.LookupPricingAttr("ForgentMullCharge", "305", "A", "-", (int)Math.Round(fltPriceLevel));
						}
						else if (fltMullWidth > 72f)
						{
							fltForgentCharge = oCommon.LookupPricingAttr("ForgentMullCharge", "305", "B", "-", (int)Math.Round(fltPriceLevel));
						}
					}
				}
				if (blnFactoryMull & strWhichWay == "Vertical")
				{
					if (blnGlastraExt)
					{
						// Vertical factory mulls band by height; past 120 in no row is read and
						// the earlier total stays.
						if (fltMullHeight <= 12f) fltMullPrice = oCommon.LookupPricingAttr("Glastra", "305", "Factory", "12", (int)Math.Round(fltPriceLevel));
						else if (fltMullHeight > 12f & fltMullHeight <= 18f) fltMullPrice = oCommon.LookupPricingAttr("Glastra", "305", "Factory", "18", (int)Math.Round(fltPriceLevel));
						else if (fltMullHeight > 18f & fltMullHeight <= 24f) fltMullPrice = oCommon.LookupPricingAttr("Glastra", "305", "Factory", "24", (int)Math.Round(fltPriceLevel));
						else if (fltMullHeight > 24f & fltMullHeight <= 30f) fltMullPrice = oCommon.LookupPricingAttr("Glastra", "305", "Factory", "30", (int)Math.Round(fltPriceLevel));
						else if (fltMullHeight > 30f & fltMullHeight <= 36f) fltMullPrice = oCommon.LookupPricingAttr("Glastra", "305", "Factory", "36", (int)Math.Round(fltPriceLevel));
						else if (fltMullHeight > 36f & fltMullHeight <= 42f) fltMullPrice = oCommon.LookupPricingAttr("Glastra", "305", "Factory", "42", (int)Math.Round(fltPriceLevel));
						else if (fltMullHeight > 42f & fltMullHeight <= 48f) fltMullPrice = oCommon.LookupPricingAttr("Glastra", "305", "Factory", "48", (int)Math.Round(fltPriceLevel));
						else if (fltMullHeight > 48f & fltMullHeight <= 54f) fltMullPrice = oCommon.LookupPricingAttr("Glastra", "305", "Factory", "54", (int)Math.Round(fltPriceLevel));
						else if (fltMullHeight > 54f & fltMullHeight <= 60f) fltMullPrice = oCommon.LookupPricingAttr("Glastra", "305", "Factory", "60", (int)Math.Round(fltPriceLevel));
						else if (fltMullHeight > 60f & fltMullHeight <= 66f) fltMullPrice = oCommon.LookupPricingAttr("Glastra", "305", "Factory", "66", (int)Math.Round(fltPriceLevel));
						else if (fltMullHeight > 66f & fltMullHeight <= 72f) fltMullPrice = oCommon.LookupPricingAttr("Glastra", "305", "Factory", "72", (int)Math.Round(fltPriceLevel));
						else if (fltMullHeight > 72f & fltMullHeight <= 78f) fltMullPrice = oCommon.LookupPricingAttr("Glastra", "305", "Factory", "78", (int)Math.Round(fltPriceLevel));
						else if (fltMullHeight > 78f & fltMullHeight <= 84f) fltMullPrice = oCommon.LookupPricingAttr("Glastra", "305", "Factory", "84", (int)Math.Round(fltPriceLevel));
						else if (fltMullHeight > 84f & fltMullHeight <= 90f) fltMullPrice = oCommon.LookupPricingAttr("Glastra", "305", "Factory", "90", (int)Math.Round(fltPriceLevel));
						else if (fltMullHeight > 90f & fltMullHeight <= 96f) fltMullPrice = oCommon.LookupPricingAttr("Glastra", "305", "Factory", "96", (int)Math.Round(fltPriceLevel));
						else if (fltMullHeight > 96f & fltMullHeight <= 102f) fltMullPrice = oCommon.LookupPricingAttr("Glastra", "305", "Factory", "102", (int)Math.Round(fltPriceLevel));
						else if (fltMullHeight > 102f & fltMullHeight <= 108f) fltMullPrice = oCommon.LookupPricingAttr("Glastra", "305", "Factory", "108", (int)Math.Round(fltPriceLevel));
						else if (fltMullHeight > 108f & fltMullHeight <= 114f) fltMullPrice = oCommon.LookupPricingAttr("Glastra", "305", "Factory", "114", (int)Math.Round(fltPriceLevel));
						else if (fltMullHeight > 114f & fltMullHeight <= 120f) fltMullPrice = oCommon.LookupPricingAttr("Glastra", "305", "Factory", "120", (int)Math.Round(fltPriceLevel));
					}
					if (blnGlastraWood)
					{
						// As on the horizontal side, the wood table runs second and wins when both
						// flags are set.
						if (fltMullHeight <= 12f) fltMullPrice = oCommon.LookupPricingAttr("GlastraWood", "305", "Factory", "12", (int)Math.Round(fltPriceLevel));
						else if (fltMullHeight > 12f & fltMullHeight <= 18f) fltMullPrice = oCommon.LookupPricingAttr("GlastraWood", "305", "Factory", "18", (int)Math.Round(fltPriceLevel));
						else if (fltMullHeight > 18f & fltMullHeight <= 24f) fltMullPrice = oCommon.LookupPricingAttr("GlastraWood", "305", "Factory", "24", (int)Math.Round(fltPriceLevel));
						else if (fltMullHeight > 24f & fltMullHeight <= 30f) fltMullPrice = oCommon.LookupPricingAttr("GlastraWood", "305", "Factory", "30", (int)Math.Round(fltPriceLevel));
						else if (fltMullHeight > 30f & fltMullHeight <= 36f) fltMullPrice = oCommon.LookupPricingAttr("GlastraWood", "305", "Factory", "36", (int)Math.Round(fltPriceLevel));
						else if (fltMullHeight > 36f & fltMullHeight <= 42f) fltMullPrice = oCommon.LookupPricingAttr("GlastraWood", "305", "Factory", "42", (int)Math.Round(fltPriceLevel));
						else if (fltMullHeight > 42f & fltMullHeight <= 48f) fltMullPrice = oCommon.LookupPricingAttr("GlastraWood", "305", "Factory", "48", (int)Math.Round(fltPriceLevel));
						else if (fltMullHeight > 48f & fltMullHeight <= 54f) fltMullPrice = oCommon.LookupPricingAttr("GlastraWood", "305", "Factory", "54", (int)Math.Round(fltPriceLevel));
						else if (fltMullHeight > 54f & fltMullHeight <= 60f) fltMullPrice = oCommon.LookupPricingAttr("GlastraWood", "305", "Factory", "60", (int)Math.Round(fltPriceLevel));
						else if (fltMullHeight > 60f & fltMullHeight <= 66f) fltMullPrice = oCommon.LookupPricingAttr("GlastraWood", "305", "Factory", "66", (int)Math.Round(fltPriceLevel));
						else if (fltMullHeight > 66f & fltMullHeight <= 72f) fltMullPrice = oCommon.LookupPricingAttr("GlastraWood", "305", "Factory", "72", (int)Math.Round(fltPriceLevel));
						else if (fltMullHeight > 72f & fltMullHeight <= 78f) fltMullPrice = oCommon.LookupPricingAttr("GlastraWood", "305", "Factory", "78", (int)Math.Round(fltPriceLevel));
						else if (fltMullHeight > 78f & fltMullHeight <= 84f) fltMullPrice = oCommon.LookupPricingAttr("GlastraWood", "305", "Factory", "84", (int)Math.Round(fltPriceLevel));
						else if (fltMullHeight > 84f & fltMullHeight <= 90f) fltMullPrice = oCommon.LookupPricingAttr("GlastraWood", "305", "Factory", "90", (int)Math.Round(fltPriceLevel));
						else if (fltMullHeight > 90f & fltMullHeight <= 96f) fltMullPrice = oCommon.LookupPricingAttr("GlastraWood", "305", "Factory", "96", (int)Math.Round(fltPriceLevel));
						else if (fltMullHeight > 96f & fltMullHeight <= 102f) fltMullPrice = oCommon.LookupPricingAttr("GlastraWood", "305", "Factory", "102", (int)Math.Round(fltPriceLevel));
						else if (fltMullHeight > 102f & fltMullHeight <= 108f) fltMullPrice = oCommon.LookupPricingAttr("GlastraWood", "305", "Factory", "108", (int)Math.Round(fltPriceLevel));
						else if (fltMullHeight > 108f & fltMullHeight <= 114f) fltMullPrice = oCommon.LookupPricingAttr("GlastraWood", "305", "Factory", "114", (int)Math.Round(fltPriceLevel));
						else if (fltMullHeight > 114f & fltMullHeight <= 120f) fltMullPrice = oCommon.LookupPricingAttr("GlastraWood", "305", "Factory", "120", (int)Math.Round(fltPriceLevel));
					}
					// The Forgent charge for vertical factory mulls uses the same A and B split by
					// height.
					if (blnVinylType)
					{
						if (fltMullHeight <= 72f)
						{
							fltForgentCharge = oCommon.LookupPricingAttr("ForgentMullCharge", "305", "A", "-", (int)Math.Round(fltPriceLevel));
						}
						else if (fltMullHeight > 72f)
						{
							fltForgentCharge = oCommon.LookupPricingAttr("ForgentMullCharge", "305", "B", "-", (int)Math.Round(fltPriceLevel));
						}
					}
				}
				// Non-vinyl-type Forgent units scale the table price by the impact factor before
				// the charge is added.
				if (!blnVinylType)
				{
					// Example: a table price of 80 with an impact factor of 1.25 gives 100 before
					// the charge is added.
					fltMullPrice *= oCommon.LookupPricingAttr("ForgentImpact", "305", "-", "-", (int)Math.Round(fltPriceLevel));
				}
				// The charge is 0 unless a band A or B lookup ran, so field mulls add nothing
				// here.
				fltMullPrice += fltForgentCharge;
				// Rounded up to a whole unit.
				fltMullPrice = SharedLibrary.MathHelpers.Round(fltMullPrice, 1f, TormeVex.GeneralMath.RoundDirection.Up);
			}
			else if (blnForgent & blnF1078)
			{
				// reinforced Forgent mull
				fltMullWidth = oMull.Width;
				fltMullHeight = oMull.Height;
				fltForgentCharge = 0f;
				// Reinforced tables extend to 168 in in the same 6-inch bands. The Forgent charge
				// bands C and D apply only to non-vinyl-type units, the reverse of the V707 rule.
				if (strWhichWay == "Horizontal")
				{
					if (blnGlastraExt)
					{
						// Example: a 130 in mull falls in the band above 126 and up to 132,
						// reading the "132" row.
						if (fltMullWidth <= 12f) fltMullPrice = oCommon.LookupPricingAttr("ReinforcedGlastra", "305", "-", "12", (int)Math.Round(fltPriceLevel));
						else if (fltMullWidth > 12f & fltMullWidth <= 18f) fltMullPrice = oCommon.LookupPricingAttr("ReinforcedGlastra", "305", "-", "18", (int)Math.Round(fltPriceLevel));
						else if (fltMullWidth > 18f & fltMullWidth <= 24f) fltMullPrice = oCommon.LookupPricingAttr("ReinforcedGlastra", "305", "-", "24", (int)Math.Round(fltPriceLevel));
						else if (fltMullWidth > 24f & fltMullWidth <= 30f) fltMullPrice = oCommon.LookupPricingAttr("ReinforcedGlastra", "305", "-", "30", (int)Math.Round(fltPriceLevel));
						else if (fltMullWidth > 30f & fltMullWidth <= 36f) fltMullPrice = oCommon.LookupPricingAttr("ReinforcedGlastra", "305", "-", "36", (int)Math.Round(fltPriceLevel));
						else if (fltMullWidth > 36f & fltMullWidth <= 42f) fltMullPrice = oCommon.LookupPricingAttr("ReinforcedGlastra", "305", "-", "42", (int)Math.Round(fltPriceLevel));
						else if (fltMullWidth > 42f & fltMullWidth <= 48f) fltMullPrice = oCommon.LookupPricingAttr("ReinforcedGlastra", "305", "-", "48", (int)Math.Round(fltPriceLevel));
						else if (fltMullWidth > 48f & fltMullWidth <= 54f) fltMullPrice = oCommon.LookupPricingAttr("ReinforcedGlastra", "305", "-", "54", (int)Math.Round(fltPriceLevel));
						else if (fltMullWidth > 54f & fltMullWidth <= 60f) fltMullPrice = oCommon.LookupPricingAttr("ReinforcedGlastra", "305", "-", "60", (int)Math.Round(fltPriceLevel));
						else if (fltMullWidth > 60f & fltMullWidth <= 66f) fltMullPrice = oCommon.LookupPricingAttr("ReinforcedGlastra", "305", "-", "66", (int)Math.Round(fltPriceLevel));
						else if (fltMullWidth > 66f & fltMullWidth <= 72f) fltMullPrice = oCommon.LookupPricingAttr("ReinforcedGlastra", "305", "-", "72", (int)Math.Round(fltPriceLevel));
						else if (fltMullWidth > 72f & fltMullWidth <= 78f) fltMullPrice = oCommon.LookupPricingAttr("ReinforcedGlastra", "305", "-", "78", (int)Math.Round(fltPriceLevel));
						else if (fltMullWidth > 78f & fltMullWidth <= 84f) fltMullPrice = oCommon.LookupPricingAttr("ReinforcedGlastra", "305", "-", "84", (int)Math.Round(fltPriceLevel));
						else if (fltMullWidth > 84f & fltMullWidth <= 90f) fltMullPrice = oCommon.LookupPricingAttr("ReinforcedGlastra", "305", "-", "90", (int)Math.Round(fltPriceLevel));
						else if (fltMullWidth > 90f & fltMullWidth <= 96f) fltMullPrice = oCommon.LookupPricingAttr("ReinforcedGlastra", "305", "-", "96", (int)Math.Round(fltPriceLevel));
						else if (fltMullWidth > 96f & fltMullWidth <= 102f) fltMullPrice = oCommon.LookupPricingAttr("ReinforcedGlastra", "305", "-", "102", (int)Math.Round(fltPriceLevel));
						else if (fltMullWidth > 102f & fltMullWidth <= 108f) fltMullPrice = oCommon.LookupPricingAttr("ReinforcedGlastra", "305", "-", "108", (int)Math.Round(fltPriceLevel));
						else if (fltMullWidth > 108f & fltMullWidth <= 114f) fltMullPrice = oCommon.LookupPricingAttr("ReinforcedGlastra", "305", "-", "114", (int)Math.Round(fltPriceLevel));
						else if (fltMullWidth > 114f & fltMullWidth <= 120f) fltMullPrice = oCommon.LookupPricingAttr("ReinforcedGlastra", "305", "-", "120", (int)Math.Round(fltPriceLevel));
						else if (fltMullWidth > 120f & fltMullWidth <= 126f) fltMullPrice = oCommon.LookupPricingAttr("ReinforcedGlastra", "305", "-", "126", (int)Math.Round(fltPriceLevel));
						else if (fltMullWidth > 126f & fltMullWidth <= 132f) fltMullPrice = oCommon.LookupPricingAttr("ReinforcedGlastra", "305", "-", "132", (int)Math.Round(fltPriceLevel));
						else if (fltMullWidth > 132f & fltMullWidth <= 138f) fltMullPrice = oCommon.LookupPricingAttr("ReinforcedGlastra", "305", "-", "138", (int)Math.Round(fltPriceLevel));
						else if (fltMullWidth > 138f & fltMullWidth <= 144f) fltMullPrice = oCommon.LookupPricingAttr("ReinforcedGlastra", "305", "-", "144", (int)Math.Round(fltPriceLevel));
						else if (fltMullWidth > 144f & fltMullWidth <= 150f) fltMullPrice = oCommon.LookupPricingAttr("ReinforcedGlastra", "305", "-", "150", (int)Math.Round(fltPriceLevel));
						else if (fltMullWidth > 150f & fltMullWidth <= 156f) fltMullPrice = oCommon.LookupPricingAttr("ReinforcedGlastra", "305", "-", "156", (int)Math.Round(fltPriceLevel));
						else if (fltMullWidth > 156f & fltMullWidth <= 162f) fltMullPrice = oCommon.LookupPricingAttr("ReinforcedGlastra", "305", "-", "162", (int)Math.Round(fltPriceLevel));
						else if (fltMullWidth > 162f & fltMullWidth <= 168f) fltMullPrice = oCommon.LookupPricingAttr("ReinforcedGlastra", "305", "-", "168", (int)Math.Round(fltPriceLevel));
					}
					if (blnGlastraWood)
					{
						// The wood table runs after the extruded one and wins when both Glastra
						// flags are set.
						if (fltMullWidth <= 12f) fltMullPrice = oCommon.LookupPricingAttr("ReinforcedGlastraWood", "305", "-", "12", (int)Math.Round(fltPriceLevel));
						else if (fltMullWidth > 12f & fltMullWidth <= 18f) fltMullPrice = oCommon.LookupPricingAttr("ReinforcedGlastraWood", "305", "-", "18", (int)Math.Round(fltPriceLevel));
						else if (fltMullWidth > 18f & fltMullWidth <= 24f) fltMullPrice = oCommon.LookupPricingAttr("ReinforcedGlastraWood", "305", "-", "24", (int)Math.Round(fltPriceLevel));
						else if (fltMullWidth > 24f & fltMullWidth <= 30f) fltMullPrice = oCommon.LookupPricingAttr("ReinforcedGlastraWood", "305", "-", "30", (int)Math.Round(fltPriceLevel));
						else if (fltMullWidth > 30f & fltMullWidth <= 36f) fltMullPrice = oCommon.LookupPricingAttr("ReinforcedGlastraWood", "305", "-", "36", (int)Math.Round(fltPriceLevel));
						else if (fltMullWidth > 36f & fltMullWidth <= 42f) fltMullPrice = oCommon.LookupPricingAttr("ReinforcedGlastraWood", "305", "-", "42", (int)Math.Round(fltPriceLevel));
						else if (fltMullWidth > 42f & fltMullWidth <= 48f) fltMullPrice = oCommon.LookupPricingAttr("ReinforcedGlastraWood", "305", "-", "48", (int)Math.Round(fltPriceLevel));
						else if (fltMullWidth > 48f & fltMullWidth <= 54f) fltMullPrice = oCommon.LookupPricingAttr("ReinforcedGlastraWood", "305", "-", "54", (int)Math.Round(fltPriceLevel));
						else if (fltMullWidth > 54f & fltMullWidth <= 60f) fltMullPrice = oCommon.LookupPricingAttr("ReinforcedGlastraWood", "305", "-", "60", (int)Math.Round(fltPriceLevel));
						else if (fltMullWidth > 60f & fltMullWidth <= 66f) fltMullPrice = oCommon.LookupPricingAttr("ReinforcedGlastraWood", "305", "-", "66", (int)Math.Round(fltPriceLevel));
						else if (fltMullWidth > 66f & fltMullWidth <= 72f) fltMullPrice = oCommon.LookupPricingAttr("ReinforcedGlastraWood", "305", "-", "72", (int)Math.Round(fltPriceLevel));
						else if (fltMullWidth > 72f & fltMullWidth <= 78f) fltMullPrice = oCommon.LookupPricingAttr("ReinforcedGlastraWood", "305", "-", "78", (int)Math.Round(fltPriceLevel));
						else if (fltMullWidth > 78f & fltMullWidth <= 84f) fltMullPrice = oCommon.LookupPricingAttr("ReinforcedGlastraWood", "305", "-", "84", (int)Math.Round(fltPriceLevel));
						else if (fltMullWidth > 84f & fltMullWidth <= 90f) fltMullPrice = oCommon.LookupPricingAttr("ReinforcedGlastraWood", "305", "-", "90", (int)Math.Round(fltPriceLevel));
						else if (fltMullWidth > 90f & fltMullWidth <= 96f) fltMullPrice = oCommon.LookupPricingAttr("ReinforcedGlastraWood", "305", "-", "96", (int)Math.Round(fltPriceLevel));
						else if (fltMullWidth > 96f & fltMullWidth <= 102f) fltMullPrice = oCommon.LookupPricingAttr("ReinforcedGlastraWood", "305", "-", "102", (int)Math.Round(fltPriceLevel));
						else if (fltMullWidth > 102f & fltMullWidth <= 108f) fltMullPrice = oCommon.LookupPricingAttr("ReinforcedGlastraWood", "305", "-", "108", (int)Math.Round(fltPriceLevel));
						else if (fltMullWidth > 108f & fltMullWidth <= 114f) fltMullPrice = oCommon.LookupPricingAttr("ReinforcedGlastraWood", "305", "-", "114", (int)Math.Round(fltPriceLevel));
						else if (fltMullWidth > 114f & fltMullWidth <= 120f) fltMullPrice = oCommon.LookupPricingAttr("ReinforcedGlastraWood", "305", "-", "120", (int)Math.Round(fltPriceLevel));
						else if (fltMullWidth > 120f & fltMullWidth <= 126f) fltMullPrice = oCommon.LookupPricingAttr("ReinforcedGlastraWood", "305", "-", "126", (int)Math.Round(fltPriceLevel));
						else if (fltMullWidth > 126f & fltMullWidth <= 132f) fltMullPrice = oCommon.LookupPricingAttr("ReinforcedGlastraWood", "305", "-", "132", (int)Math.Round(fltPriceLevel));
						else if (fltMullWidth > 132f & fltMullWidth <= 138f) fltMullPrice = oCommon.LookupPricingAttr("ReinforcedGlastraWood", "305", "-", "138", (int)Math.Round(fltPriceLevel));
						else if (fltMullWidth > 138f & fltMullWidth <= 144f) fltMullPrice = oCommon.LookupPricingAttr("ReinforcedGlastraWood", "305", "-", "144", (int)Math.Round(fltPriceLevel));
						else if (fltMullWidth > 144f & fltMullWidth <= 150f) fltMullPrice = oCommon.LookupPricingAttr("ReinforcedGlastraWood", "305", "-", "150", (int)Math.Round(fltPriceLevel));
						else if (fltMullWidth > 150f & fltMullWidth <= 156f) fltMullPrice = oCommon.LookupPricingAttr("ReinforcedGlastraWood", "305", "-", "156", (int)Math.Round(fltPriceLevel));
						else if (fltMullWidth > 156f & fltMullWidth <= 162f) fltMullPrice = oCommon.LookupPricingAttr("ReinforcedGlastraWood", "305", "-", "162", (int)Math.Round(fltPriceLevel));
						else if (fltMullWidth > 162f & fltMullWidth <= 168f) fltMullPrice = oCommon.LookupPricingAttr("ReinforcedGlastraWood", "305", "-", "168", (int)Math.Round(fltPriceLevel));
					}
					if (!blnVinylType)
					{
						if (fltMullWidth <= 72f)
						{
							// Example: a non-vinyl-type Forgent mull of 60 in adds band C, one of
							// 90 in adds band D.
							fltForgentCharge = oCommon.LookupPricingAttr("ForgentMullCharge", "305", "C", "-", (int)Math.Round(fltPriceLevel));
						}
						else if (fltMullWidth > 72f)
						{
							fltForgentCharge = oCommon.LookupPricingAttr("ForgentMullCharge", "305", "D", "-", (int)Math.Round(fltPriceLevel));
						}
					}
				}
				if (strWhichWay == "Vertical")
				{
					if (blnGlastraExt)
					{
						// Past 168 in no row is read and the earlier total stays.
						if (fltMullHeight <= 12f) fltMullPrice = oCommon.LookupPricingAttr("ReinforcedGlastra", "305", "-", "12", (int)Math.Round(fltPriceLevel));
						else if (fltMullHeight > 12f & fltMullHeight <= 18f) fltMullPrice = oCommon.LookupPricingAttr("ReinforcedGlastra", "305", "-", "18", (int)Math.Round(fltPriceLevel));
						else if (fltMullHeight > 18f & fltMullHeight <= 24f) fltMullPrice = oCommon.LookupPricingAttr("ReinforcedGlastra", "305", "-", "24", (int)Math.Round(fltPriceLevel));
						else if (fltMullHeight > 24f & fltMullHeight <= 30f) fltMullPrice = oCommon.LookupPricingAttr("ReinforcedGlastra", "305", "-", "30", (int)Math.Round(fltPriceLevel));
						else if (fltMullHeight > 30f & fltMullHeight <= 36f) fltMullPrice = oCommon.LookupPricingAttr("ReinforcedGlastra", "305", "-", "36", (int)Math.Round(fltPriceLevel));
						else if (fltMullHeight > 36f & fltMullHeight <= 42f) fltMullPrice = oCommon.LookupPricingAttr("ReinforcedGlastra", "305", "-", "42", (int)Math.Round(fltPriceLevel));
						else if (fltMullHeight > 42f & fltMullHeight <= 48f) fltMullPrice = oCommon.LookupPricingAttr("ReinforcedGlastra", "305", "-", "48", (int)Math.Round(fltPriceLevel));
						else if (fltMullHeight > 48f & fltMullHeight <= 54f) fltMullPrice = oCommon.LookupPricingAttr("ReinforcedGlastra", "305", "-", "54", (int)Math.Round(fltPriceLevel));
						else if (fltMullHeight > 54f & fltMullHeight <= 60f) fltMullPrice = oCommon.LookupPricingAttr("ReinforcedGlastra", "305", "-", "60", (int)Math.Round(fltPriceLevel));
						else if (fltMullHeight > 60f & fltMullHeight <= 66f) fltMullPrice = oCommon.LookupPricingAttr("ReinforcedGlastra", "305", "-", "66", (int)Math.Round(fltPriceLevel));
						else if (fltMullHeight > 66f & fltMullHeight <= 72f) fltMullPrice = oCommon.LookupPricingAttr("ReinforcedGlastra", "305", "-", "72", (int)Math.Round(fltPriceLevel));
						else if (fltMullHeight > 72f & fltMullHeight <= 78f) fltMullPrice = oCommon.LookupPricingAttr("ReinforcedGlastra", "305", "-", "78", (int)Math.Round(fltPriceLevel));
						else if (fltMullHeight > 78f & fltMullHeight <= 84f) fltMullPrice = oCommon.LookupPricingAttr("ReinforcedGlastra", "305", "-", "84", (int)Math.Round(fltPriceLevel));
						else if (fltMullHeight > 84f & fltMullHeight <= 90f) fltMullPrice = oCommon.LookupPricingAttr("ReinforcedGlastra", "305", "-", "90", (int)Math.Round(fltPriceLevel));
						else if (fltMullHeight > 90f & fltMullHeight <= 96f) fltMullPrice = oCommon.LookupPricingAttr("ReinforcedGlastra", "305", "-", "96", (int)Math.Round(fltPriceLevel));
						else if (fltMullHeight > 96f & fltMullHeight <= 102f) fltMullPrice = oCommon.LookupPricingAttr("ReinforcedGlastra", "305", "-", "102", (int)Math.Round(fltPriceLevel));
						else if (fltMullHeight > 102f & fltMullHeight <= 108f) fltMullPrice = oCommon.LookupPricingAttr("ReinforcedGlastra", "305", "-", "108", (int)Math.Round(fltPriceLevel));
						else if (fltMullHeight > 108f & fltMullHeight <= 114f) fltMullPrice = oCommon.LookupPricingAttr("ReinforcedGlastra", "305", "-", "114", (int)Math.Round(fltPriceLevel));
						else if (fltMullHeight > 114f & fltMullHeight <= 120f) fltMullPrice = oCommon.LookupPricingAttr("ReinforcedGlastra", "305", "-", "120", (int)Math.Round(fltPriceLevel));
						else if (fltMullHeight > 120f & fltMullHeight <= 126f) fltMullPrice = oCommon.LookupPricingAttr("ReinforcedGlastra", "305", "-", "126", (int)Math.Round(fltPriceLevel));
						else if (fltMullHeight > 126f & fltMullHeight <= 132f) fltMullPrice = oCommon.LookupPricingAttr("ReinforcedGlastra", "305", "-", "132", (int)Math.Round(fltPriceLevel));
						else if (fltMullHeight > 132f & fltMullHeight <= 138f) fltMullPrice = oCommon.LookupPricingAttr("ReinforcedGlastra", "305", "-", "138", (int)Math.Round(fltPriceLevel));
						else if (fltMullHeight > 138f & fltMullHeight <= 144f) fltMullPrice = oCommon.LookupPricingAttr("ReinforcedGlastra", "305", "-", "144", (int)Math.Round(fltPriceLevel));
						else if (fltMullHeight > 144f & fltMullHeight <= 150f) fltMullPrice = oCommon.LookupPricingAttr("ReinforcedGlastra", "305", "-", "150", (int)Math.Round(fltPriceLevel));
						else if (fltMullHeight > 150f & fltMullHeight <= 156f) fltMullPrice = oCommon.LookupPricingAttr("ReinforcedGlastra", "305", "-", "156", (int)Math.Round(fltPriceLevel));
						else if (fltMullHeight > 156f & fltMullHeight <= 162f) fltMullPrice = oCommon.LookupPricingAttr("ReinforcedGlastra", "305", "-", "162", (int)Math.Round(fltPriceLevel));
						else if (fltMullHeight > 162f & fltMullHeight <= 168f) fltMullPrice = oCommon.LookupPricingAttr("ReinforcedGlastra", "305", "-", "168", (int)Math.Round(fltPriceLevel));
					}
					if (blnGlastraWood)
					{
						// Vertical reinforced wood rows use the same 6-inch bands up to 168 in.
						if (fltMullHeight <= 12f) fltMullPrice = oCommon.LookupPricingAttr("ReinforcedGlastraWood", "305", "-", "12", (int)Math.Round(fltPriceLevel));
						else if (fltMullHeight > 12f & fltMullHeight <= 18f) fltMullPrice = oCommon.LookupPricingAttr("ReinforcedGlastraWood", "305", "-", "18", (int)Math.Round(fltPriceLevel));
						else if (fltMullHeight > 18f & fltMullHeight <= 24f) fltMullPrice = oCommon.LookupPricingAttr("ReinforcedGlastraWood", "305", "-", "24", (int)Math.Round(fltPriceLevel));
						else if (fltMullHeight > 24f & fltMullHeight <= 30f) fltMullPrice = oCommon.LookupPricingAttr("ReinforcedGlastraWood", "305", "-", "30", (int)Math.Round(fltPriceLevel));
						else if (fltMullHeight > 30f & fltMullHeight <= 36f) fltMullPrice = oCommon.LookupPricingAttr("ReinforcedGlastraWood", "305", "-", "36", (int)Math.Round(fltPriceLevel));
						else if (fltMullHeight > 36f & fltMullHeight <= 42f) fltMullPrice = oCommon.LookupPricingAttr("ReinforcedGlastraWood", "305", "-", "42", (int)Math.Round(fltPriceLevel));
						else if (fltMullHeight > 42f & fltMullHeight <= 48f) fltMullPrice = oCommon.LookupPricingAttr("ReinforcedGlastraWood", "305", "-", "48", (int)Math.Round(fltPriceLevel));
						else if (fltMullHeight > 48f & fltMullHeight <= 54f) fltMullPrice = oCommon.LookupPricingAttr("ReinforcedGlastraWood", "305", "-", "54", (int)Math.Round(fltPriceLevel));
						else if (fltMullHeight > 54f & fltMullHeight <= 60f) fltMullPrice = oCommon.LookupPricingAttr("ReinforcedGlastraWood", "305", "-", "60", (int)Math.Round(fltPriceLevel));
						else if (fltMullHeight > 60f & fltMullHeight <= 66f) fltMullPrice = oCommon.LookupPricingAttr("ReinforcedGlastraWood", "305", "-", "66", (int)Math.Round(fltPriceLevel));
						else if (fltMullHeight > 66f & fltMullHeight <= 72f) fltMullPrice = oCommon.LookupPricingAttr("ReinforcedGlastraWood", "305", "-", "72", (int)Math.Round(fltPriceLevel));
						else if (fltMullHeight > 72f & fltMullHeight <= 78f) fltMullPrice = oCommon.LookupPricingAttr("ReinforcedGlastraWood", "305", "-", "78", (int)Math.Round(fltPriceLevel));
						else if (fltMullHeight > 78f & fltMullHeight <= 84f) fltMullPrice = oCommon.LookupPricingAttr("ReinforcedGlastraWood", "305", "-", "84", (int)Math.Round(fltPriceLevel));
						else if (fltMullHeight > 84f & fltMullHeight <= 90f) fltMullPrice = oCommon.LookupPricingAttr("ReinforcedGlastraWood", "305", "-", "90", (int)Math.Round(fltPriceLevel));
						else if (fltMullHeight > 90f & fltMullHeight <= 96f) fltMullPrice = oCommon.LookupPricingAttr("ReinforcedGlastraWood", "305", "-", "96", (int)Math.Round(fltPriceLevel));
						else if (fltMullHeight > 96f & fltMullHeight <= 102f) fltMullPrice = oCommon.LookupPricingAttr("ReinforcedGlastraWood", "305", "-", "102", (int)Math.Round(fltPriceLevel));
						else if (fltMullHeight > 102f & fltMullHeight <= 108f) fltMullPrice = oCommon.LookupPricingAttr("ReinforcedGlastraWood", "305", "-", "108", (int)Math.Round(fltPriceLevel));
						else if (fltMullHeight > 108f & fltMullHeight <= 114f) fltMullPrice = oCommon.LookupPricingAttr("ReinforcedGlastraWood", "305", "-", "114", (int)Math.Round(fltPriceLevel));
						else if (fltMullHeight > 114f & fltMullHeight <= 120f) fltMullPrice = oCommon.LookupPricingAttr("ReinforcedGlastraWood", "305", "-", "120", (int)Math.Round(fltPriceLevel));
						else if (fltMullHeight > 120f & fltMullHeight <= 126f) fltMullPrice = oCommon.LookupPricingAttr("ReinforcedGlastraWood", "305", "-", "126", (int)Math.Round(fltPriceLevel));
						else if (fltMullHeight > 126f & fltMullHeight <= 132f) fltMullPrice = oCommon.LookupPricingAttr("ReinforcedGlastraWood", "305", "-", "132", (int)Math.Round(fltPriceLevel));
						else if (fltMullHeight > 132f & fltMullHeight <= 138f) fltMullPrice = oCommon.LookupPricingAttr("ReinforcedGlastraWood", "305", "-", "138", (int)Math.Round(fltPriceLevel));
						else if (fltMullHeight > 138f & fltMullHeight <= 144f) fltMullPrice = oCommon.LookupPricingAttr("ReinforcedGlastraWood", "305", "-", "144", (int)Math.Round(fltPriceLevel));
						else if (fltMullHeight > 144f & fltMullHeight <= 150f) fltMullPrice = oCommon.LookupPricingAttr("ReinforcedGlastraWood", "305", "-", "150", (int)Math.Round(fltPriceLevel));
						else if (fltMullHeight > 150f & fltMullHeight <= 156f) fltMullPrice = oCommon.LookupPricingAttr("ReinforcedGlastraWood", "305", "-", "156", (int)Math.Round(fltPriceLevel));
						else if (fltMullHeight > 156f & fltMullHeight <= 162f) fltMullPrice = oCommon.LookupPricingAttr("ReinforcedGlastraWood", "305", "-", "162", (int)Math.Round(fltPriceLevel));
						else if (fltMullHeight > 162f & fltMullHeight <= 168f) fltMullPrice = oCommon.LookupPricingAttr("ReinforcedGlastraWood", "305", "-", "168", (int)Math.Round(fltPriceLevel));
					}
					if (!blnVinylType)
					{
						if (fltMullHeight <= 72f)
						{
							// Charge bands C and D apply to non-vinyl-type units on vertical calls
							// too.
							fltForgentCharge = oCommon.LookupPricingAttr("ForgentMullCharge", "305", "C", "-", (int)Math.Round(fltPriceLevel));
						}
						else if (fltMullHeight > 72f)
						{
							fltForgentCharge = oCommon.LookupPricingAttr("ForgentMullCharge", "305", "D", "-", (int)Math.Round(fltPriceLevel));
						}
					}
				}
				// The charge is 0 for vinyl-type units on both directions.
				fltMullPrice += fltForgentCharge;
				// Rounded up to a whole unit after the charge is added.
				fltMullPrice = SharedLibrary.MathHelpers.Round(fltMullPrice, 1f, TormeVex.GeneralMath.RoundDirection.Up);
			}
			// Applied after every other rule, so the no-filler multiplier scales whatever total
			// was reached, including Vivante and Forgent prices.
			if (oMull.SelectedMullOption != null && oMull.SelectedMullOption.BackendName == "Spread Mull w/o Filler")
			{
				// The multiplier row is looked up with zero keys in table 41; for example, 100 ×
				// 0.9 gives 90.
				fltSpreadMultiplier = DataAccess.LookupPricingDim("SpreadMullNoFiller", "41", 0f, 0f, ref htReturnCode, (int)Math.Round(fltPriceLevel));
				fltMullPrice *= fltSpreadMultiplier;
			}
			// The result is the last value any step wrote; a wrong-direction call returns whatever
			// the flat and zero-length steps produced.
			return fltMullPrice;
		}
	}
}
