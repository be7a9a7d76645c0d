/*
 * Sets which dimension questions of a windowset are available, visible and locked, and what some
 * of them are called. StandardWindowsetDimensionFiltering is the entry point. It first checks the
 * shape's dimension assignment and then works through shape, product configuration, roof pitch,
 * tip-to-tip measurement type, product type, call sizes, workflow and drawing sync, in that order.
 * No state is held here: every step writes to the windowset's Dimension and Answer objects, so a
 * later step can override an earlier one. The three helpers below handle the split question, the
 * read-only tip-to-tip displays for other measurement types, and the tip-to-tip display names.
 */
using System;
using System.Diagnostics;
using System.Drawing;
using System.Windows.Forms;
using Microsoft.VisualBasic;
using ZALDETIA.BusinessObjectInterfaces;
using ZALDETIA.BusinessObjectInterfaces.ParadigmWindows;
using TormeVex;
using TormeVex.CommonDBFunctions;
using TormeVex.CommonExtended;
using TormeVex.CommonExtended.BusinessObjectHelperClasses;
using TormeVex.DataFunctions;
using TormeVex.ParadigmPlusHelpers;
using ZALDETIA.DataAccessInterface.BusinessObjectHelperClasses;
using WeltaRia;
using ZALDETIA.PricingLibrary;
using ZALDETIA.RenderControl;
using Paradigm_Windows_Classes.Checkout;

namespace WeltaRia.PKLibrary
{
	public partial class NonCS_DimensionLogic : WeltaRia.VSAPKLibrary
	{
		/// <summary>
		/// Runs the whole filtering pass for one windowset, with each numbered step adjusting the
		/// same Dimensions collection. If the assigned dimensions are not valid it throws right
		/// away, so the split and corner-unit filtering at the end never run for an invalid setup.
		/// </summary>
		public virtual void StandardWindowsetDimensionFiltering(AWindowset SourceWindowset)
		{
			//----STEP 0: Source Data is passed---------
			StatusLogging.WriteSimpleLogMessage("<BeforeWindowSetFillWindows -> StandardWindowsetDimensionFiltering>  Began Standard Windowset Dimension Filtering for WSID " + SourceWindowset.WSID.ToString());
			//----STEP 1: Cache info for general use---------

			DimensionWorkflowSettingsTS oWFSettings = DimensionWorkflowSettingsTS.GetSettings(SourceWindowset);

			// The measurement-type answers are filtered before validation and before
			// GetTipToTipType is read in step 7, so the tip-to-tip type used later comes from the
			// already filtered question.
			FilterMeasurementTypeQuestionAnswers(SourceWindowset.Dimensions, GetAvailableTipToTipMeasurementTypes(SourceWindowset));


            //----STEP 2: Validate the dimension assignment for the this shape-----------
            if (IsAssignedDimensionsValid(SourceWindowset))
			{
				// Facing is hidden on every valid pass, but only when the windowset has that
				// dimension.
				if (SourceWindowset.Dimensions["Facing"] != null)
				{
					SourceWindowset.Dimensions["Facing"].Visible = false;
				}

				//----STEP 3: Determine if any of our dimensions are working in tip to tip
				bool oUsingTip2Tip = IsWindowsetMeasuringByTipToTip(SourceWindowset);

				//---STEP 4: Look at standard dimensions.
				foreach (string oDimensionName in SharedLibrary.StandardWindowsetDimensionNames)
				{
					// Only standard names that exist on this windowset are passed in the loop, and
					// each gets false as the last argument.
					if (SourceWindowset.Dimensions.DimensionExists(oDimensionName))
					{
						SetWindowsetDimensionAvailabilityStandard(SourceWindowset.GrowSize, oUsingTip2Tip, SourceWindowset.Dimensions[oDimensionName], false);
					}
				}

				//---STEP 4B: Make some exceptions
				SetWindowsetDimensionAvailabilityStandard(SourceWindowset.GrowSize, oUsingTip2Tip, SourceWindowset.Dimensions["Overall Frame Width"], true);
				// These calls run after the loop so they override it for single dimensions:
				// Overall Frame Width and Height get true, while the Desired and side tip-to-tip
				// dimensions get false. Unlike the loop, they index by name without an existence
				// check.
				SetWindowsetDimensionAvailabilityStandard(SourceWindowset.GrowSize, oUsingTip2Tip, SourceWindowset.Dimensions["Overall Frame Height"], true);
                SetWindowsetDimensionAvailabilityStandard(SourceWindowset.GrowSize, oUsingTip2Tip, SourceWindowset.Dimensions["Desired Width"], false);
                SetWindowsetDimensionAvailabilityStandard(SourceWindowset.GrowSize, oUsingTip2Tip, SourceWindowset.Dimensions["Desired Height"], false);
                SetWindowsetDimensionAvailabilityStandard(SourceWindowset.GrowSize, oUsingTip2Tip, SourceWindowset.Dimensions["Desired TipToTip Width"], false);
                SetWindowsetDimensionAvailabilityStandard(SourceWindowset.GrowSize, oUsingTip2Tip, SourceWindowset.Dimensions["Desired TipToTip Height"], false);
                SetWindowsetDimensionAvailabilityStandard(SourceWindowset.GrowSize, oUsingTip2Tip, SourceWindowset.Dimensions["TipToTip Side 1 Width"], false);
                SetWindowsetDimensionAvailabilityStandard(SourceWindowset.GrowSize, oUsingTip2Tip, SourceWindowset.Dimensions["TipToTip Side 2 Width"], false);
				
				

				// For the two block-and-tackle configurations, opening width, opening height and
				// projection go through the Window variant, which takes no tip-to-tip flag. They
				// are then locked, and because Locked is set after the availability call it holds
				// whatever that call left.
				switch (SourceWindowset.ProductConfiguration)
				{
					case WeltaRia.ProductConfigurations.Block_and_tackle:
					case WeltaRia.ProductConfigurations.Block_and_tackle_Buck:
						SetWindowDimensionAvailabilityStandard(SourceWindowset.GrowSize, SourceWindowset.Dimensions["Overall Opening Width"], true);
                        SetWindowDimensionAvailabilityStandard(SourceWindowset.GrowSize, SourceWindowset.Dimensions["Overall Opening Height"], true);
                        SetWindowDimensionAvailabilityStandard(SourceWindowset.GrowSize, SourceWindowset.Dimensions["Projection"], true);

                        SourceWindowset.Dimensions["Overall Opening Width"].Locked = true;
                        SourceWindowset.Dimensions["Overall Opening Height"].Locked = true;
                        SourceWindowset.Dimensions["Projection"].Locked = true;
                        break;
				}

				//---STEP 5: Switch off the windowShape, right overall.
				switch (SourceWindowset.Shape)
				{
					// Each shape case passes true for the extra dimensions that shape needs on top
					// of the standard set. A shape with no case keeps the settings from the loop
					// and the exceptions above.
					case WeltaRia.WindowTypes.FB18_Triangle:
						SetWindowsetDimensionAvailabilityStandard(SourceWindowset.GrowSize, oUsingTip2Tip, SourceWindowset.Dimensions["Overall Frame Short Side"], true);
						SetWindowsetDimensionAvailabilityStandard(SourceWindowset.GrowSize, oUsingTip2Tip, SourceWindowset.Dimensions["Roof Pitch Entry"], true);
						break;

					case WeltaRia.WindowTypes.Triangle:
						SetWindowsetDimensionAvailabilityStandard(SourceWindowset.GrowSize, oUsingTip2Tip, SourceWindowset.Dimensions["Overall Frame Short Side"], true);
						SetWindowsetDimensionAvailabilityStandard(SourceWindowset.GrowSize, oUsingTip2Tip, SourceWindowset.Dimensions["Roof Pitch Entry"], true);
						break;

					case WeltaRia.WindowTypes.Eyebrow:
						SetWindowsetDimensionAvailabilityStandard(SourceWindowset.GrowSize, oUsingTip2Tip, SourceWindowset.Dimensions["Roof Pitch Entry"], true);
						break;

                    case WeltaRia.WindowTypes.Eyebrow_Triangle:
                        SetWindowsetDimensionAvailabilityStandard(SourceWindowset.GrowSize, oUsingTip2Tip, SourceWindowset.Dimensions["Roof Pitch Entry"], true);
                        break;

					// Trapezoid is the only case that passes false for dimensions here, turning
					// off height, head and sill length in favour of separate left and right head
					// lengths. Because it runs after the exceptions, it overrides the true given
					// to Overall Frame Height above.
					case WeltaRia.WindowTypes.Trapezoid:
						SetWindowsetDimensionAvailabilityStandard(SourceWindowset.GrowSize, oUsingTip2Tip, SourceWindowset.Dimensions["Overall Frame Height"], false);
						SetWindowsetDimensionAvailabilityStandard(SourceWindowset.GrowSize, oUsingTip2Tip, SourceWindowset.Dimensions["Overall Frame Head Length"], false);
						SetWindowsetDimensionAvailabilityStandard(SourceWindowset.GrowSize, oUsingTip2Tip, SourceWindowset.Dimensions["Overall Frame Sill Length"], false);
						SetWindowsetDimensionAvailabilityStandard(SourceWindowset.GrowSize, oUsingTip2Tip, SourceWindowset.Dimensions["Overall Frame Left Head Length"], true);
						SetWindowsetDimensionAvailabilityStandard(SourceWindowset.GrowSize, oUsingTip2Tip, SourceWindowset.Dimensions["Overall Frame Right Head Length"], true);
						break;

					case WeltaRia.WindowTypes.Trapezoid_King:
						SetWindowsetDimensionAvailabilityStandard(SourceWindowset.GrowSize, oUsingTip2Tip, SourceWindowset.Dimensions["Roof Pitch Entry"], true);
						SetWindowsetDimensionAvailabilityStandard(SourceWindowset.GrowSize, oUsingTip2Tip, SourceWindowset.Dimensions["Overall Frame Pitch Offset"], true);
						break;

					case WeltaRia.WindowTypes.Trapezoid_Queen:
						SetWindowsetDimensionAvailabilityStandard(SourceWindowset.GrowSize, oUsingTip2Tip, SourceWindowset.Dimensions["Roof Pitch Entry"], true);
						SetWindowsetDimensionAvailabilityStandard(SourceWindowset.GrowSize, oUsingTip2Tip, SourceWindowset.Dimensions["Overall Frame Pitch Offset"], true);
						break;

					case WeltaRia.WindowTypes.Parallelogram_Skewed:
						SetWindowsetDimensionAvailabilityStandard(SourceWindowset.GrowSize, oUsingTip2Tip, SourceWindowset.Dimensions["Overall Frame Short Side"], true);
						SetWindowsetDimensionAvailabilityStandard(SourceWindowset.GrowSize, oUsingTip2Tip, SourceWindowset.Dimensions["Overall Frame Head Length"], true);
						SetWindowsetDimensionAvailabilityStandard(SourceWindowset.GrowSize, oUsingTip2Tip, SourceWindowset.Dimensions["Roof Pitch Entry"], true);
						break;

					case WeltaRia.WindowTypes.Parallelogram_Queen:
						SetWindowsetDimensionAvailabilityStandard(SourceWindowset.GrowSize, oUsingTip2Tip, SourceWindowset.Dimensions["Overall Frame Short Side"], true);
						SetWindowsetDimensionAvailabilityStandard(SourceWindowset.GrowSize, oUsingTip2Tip, SourceWindowset.Dimensions["Overall Frame Head Length"], true);
						SetWindowsetDimensionAvailabilityStandard(SourceWindowset.GrowSize, oUsingTip2Tip, SourceWindowset.Dimensions["Roof Pitch Entry"], true);
						break;

					case WeltaRia.WindowTypes.Octagon:
						SetWindowsetDimensionAvailabilityStandard(SourceWindowset.GrowSize, oUsingTip2Tip, SourceWindowset.Dimensions["Overall Frame Head Length"], true);
						break;

					case WeltaRia.WindowTypes.DFW_Arch:
						SetWindowsetDimensionAvailabilityStandard(SourceWindowset.GrowSize, oUsingTip2Tip, SourceWindowset.Dimensions["Overall Frame Radius"], true);
						break;

					case WeltaRia.WindowTypes.Segment_1:
						SetWindowsetDimensionAvailabilityStandard(SourceWindowset.GrowSize, oUsingTip2Tip, SourceWindowset.Dimensions["Overall Frame Short Side"], true);
						SetWindowsetDimensionAvailabilityStandard(SourceWindowset.GrowSize, oUsingTip2Tip, SourceWindowset.Dimensions["Overall Frame Radius"], true);
						break;

					case WeltaRia.WindowTypes.Equilateral_Triangle_1:
						SetWindowsetDimensionAvailabilityStandard(SourceWindowset.GrowSize, oUsingTip2Tip, SourceWindowset.Dimensions["Overall Frame Radius"], true);
						break;

					case WeltaRia.WindowTypes.Equilateral_Triangle_2:
						SetWindowsetDimensionAvailabilityStandard(SourceWindowset.GrowSize, oUsingTip2Tip, SourceWindowset.Dimensions["Overall Frame Short Side"], true);
						SetWindowsetDimensionAvailabilityStandard(SourceWindowset.GrowSize, oUsingTip2Tip, SourceWindowset.Dimensions["Overall Frame Radius"], true);
						break;

					case WeltaRia.WindowTypes.Circle_2:
						SetWindowsetDimensionAvailabilityStandard(SourceWindowset.GrowSize, oUsingTip2Tip, SourceWindowset.Dimensions["Overall Frame Radius"], true);
						break;

					case WeltaRia.WindowTypes.Circle_1:
						SetWindowsetDimensionAvailabilityStandard(SourceWindowset.GrowSize, oUsingTip2Tip, SourceWindowset.Dimensions["Overall Frame Short Side"], true);
						SetWindowsetDimensionAvailabilityStandard(SourceWindowset.GrowSize, oUsingTip2Tip, SourceWindowset.Dimensions["Overall Frame Radius"], true);
						break;

					case WeltaRia.WindowTypes.Diamond_1:
						SetWindowsetDimensionAvailabilityStandard(SourceWindowset.GrowSize, oUsingTip2Tip, SourceWindowset.Dimensions["Overall Frame Radius"], true);
						break;

					case WeltaRia.WindowTypes.Diamond_2:
						SetWindowsetDimensionAvailabilityStandard(SourceWindowset.GrowSize, oUsingTip2Tip, SourceWindowset.Dimensions["Overall Frame Short Side"], true);
						SetWindowsetDimensionAvailabilityStandard(SourceWindowset.GrowSize, oUsingTip2Tip, SourceWindowset.Dimensions["Overall Frame Radius"], true);
						break;

					case WeltaRia.WindowTypes.Oval_Ellipse_2:
						SetWindowsetDimensionAvailabilityStandard(SourceWindowset.GrowSize, oUsingTip2Tip, SourceWindowset.Dimensions["Overall Frame Minor Radius"], true);
						SetWindowsetDimensionAvailabilityStandard(SourceWindowset.GrowSize, oUsingTip2Tip, SourceWindowset.Dimensions["Overall Frame Major Radius"], true);
						break;

					case WeltaRia.WindowTypes.Oval_Ellipse_1:
						SetWindowsetDimensionAvailabilityStandard(SourceWindowset.GrowSize, oUsingTip2Tip, SourceWindowset.Dimensions["Overall Frame Short Side"], true);
						SetWindowsetDimensionAvailabilityStandard(SourceWindowset.GrowSize, oUsingTip2Tip, SourceWindowset.Dimensions["Overall Frame Minor Radius"], true);
						SetWindowsetDimensionAvailabilityStandard(SourceWindowset.GrowSize, oUsingTip2Tip, SourceWindowset.Dimensions["Overall Frame Major Radius"], true);
						break;

					case WeltaRia.WindowTypes.Rectangle_Ellipse_1:
						SetWindowsetDimensionAvailabilityStandard(SourceWindowset.GrowSize, oUsingTip2Tip, SourceWindowset.Dimensions["Overall Frame Minor Radius"], true);
						SetWindowsetDimensionAvailabilityStandard(SourceWindowset.GrowSize, oUsingTip2Tip, SourceWindowset.Dimensions["Overall Frame Major Radius"], true);
						break;

					case WeltaRia.WindowTypes.Oval_Ellipse_3:
						SetWindowsetDimensionAvailabilityStandard(SourceWindowset.GrowSize, oUsingTip2Tip, SourceWindowset.Dimensions["Overall Frame Short Side"], true);
						SetWindowsetDimensionAvailabilityStandard(SourceWindowset.GrowSize, oUsingTip2Tip, SourceWindowset.Dimensions["Overall Frame Minor Radius"], true);
						SetWindowsetDimensionAvailabilityStandard(SourceWindowset.GrowSize, oUsingTip2Tip, SourceWindowset.Dimensions["Overall Frame Major Radius"], true);
						break;

					case WeltaRia.WindowTypes.Pie_1:
						SetWindowsetDimensionAvailabilityStandard(SourceWindowset.GrowSize, oUsingTip2Tip, SourceWindowset.Dimensions["Overall Frame Radius"], true);
						break;

					case WeltaRia.WindowTypes.Pie_2:
						SetWindowsetDimensionAvailabilityStandard(SourceWindowset.GrowSize, oUsingTip2Tip, SourceWindowset.Dimensions["Overall Frame Short Side"], true);
						SetWindowsetDimensionAvailabilityStandard(SourceWindowset.GrowSize, oUsingTip2Tip, SourceWindowset.Dimensions["Overall Frame Radius"], true);
						break;

					case WeltaRia.WindowTypes.Pie_3:
						SetWindowsetDimensionAvailabilityStandard(SourceWindowset.GrowSize, oUsingTip2Tip, SourceWindowset.Dimensions["Overall Frame Minor Radius"], true);
						SetWindowsetDimensionAvailabilityStandard(SourceWindowset.GrowSize, oUsingTip2Tip, SourceWindowset.Dimensions["Overall Frame Major Radius"], true);
						break;

					case WeltaRia.WindowTypes.Minor_Radius:
						SetWindowsetDimensionAvailabilityStandard(SourceWindowset.GrowSize, oUsingTip2Tip, SourceWindowset.Dimensions["Overall Frame Radius"], true);
						break;

					case WeltaRia.WindowTypes.Pentagon:
						SetWindowsetDimensionAvailabilityStandard(SourceWindowset.GrowSize, oUsingTip2Tip, SourceWindowset.Dimensions["Overall Frame Short Side"], true);
						SetWindowsetDimensionAvailabilityStandard(SourceWindowset.GrowSize, oUsingTip2Tip, SourceWindowset.Dimensions["Overall Frame Radius"], true);
						break;

					case WeltaRia.WindowTypes.Half_Octagon:
						SetWindowsetDimensionAvailabilityStandard(SourceWindowset.GrowSize, oUsingTip2Tip, SourceWindowset.Dimensions["Overall Frame Head Length"], true);
						SetWindowsetDimensionAvailabilityStandard(SourceWindowset.GrowSize, oUsingTip2Tip, SourceWindowset.Dimensions["Roof Pitch Entry"], true);
						break;
				}

				//---STEP 6: Go ahead and show us a pitch if the shape has the dimension.
				Dimension oRoofPitchID = SourceWindowset.Dimensions["Roof Pitch Entry"];
				// This step is skipped when the shape has no Roof Pitch Entry dimension at all.
				if (oRoofPitchID != null)
				{
					// Available is true only when a current answer exists and its backend name is
					// not "No". With no answer, rise and run stay hidden.
					bool Available = false;

					if (oRoofPitchID.CurrentAnswer != null)
					{
						Available = (!(oRoofPitchID.CurrentAnswer.BackendName == "No"));
					}

                    SourceWindowset.Dimensions["Roof Pitch Rise"].Visible = Available;
                    SourceWindowset.Dimensions["Roof Pitch Run"].Visible = Available;

                    // When a pitch is in use, the dimension that the pitch drives is locked. For
                    // example, a Trapezoid_King whose pitch answer is anything but "No" gets its
                    // Pitch Offset locked, and answering "No" unlocks it again.
                    switch (SourceWindowset.Shape)
					{
                        case WeltaRia.WindowTypes.Eyebrow_Triangle:
                            SourceWindowset.Dimensions["Overall Frame Height"].Locked = Available;
                            break;

						case WeltaRia.WindowTypes.Trapezoid_King:
						case WeltaRia.WindowTypes.Trapezoid_Queen:
							SourceWindowset.Dimensions["Overall Frame Pitch Offset"].Locked = Available;
							break;

						case WeltaRia.WindowTypes.Half_Octagon:
							SourceWindowset.Dimensions["Overall Frame Head Length"].Locked = Available;
							break;
					}
				}

				//---STEP 7: Filter TipToTip
				SourceWindowset.Dimensions["TipToTip Measurement Type"].Locked = false;
				// The measurement-type question is unlocked and shown on every pass before the
				// type is read, so any lock from an earlier pass does not carry over.
				SourceWindowset.Dimensions["TipToTip Measurement Type"].Visible = true;
				TipToTipTypes eTipToTipType = SharedLibrary.GetTipToTipType(SourceWindowset.Dimensions);
				// This decides whether Short Side joins the editable tip-to-tip dimensions and,
				// further down, whether the read-only Short Side displays are shown.
				bool offsetSidesUseTrueGeometry = TipToTipUseTrueGeometricOffsets(SourceWindowset.Shape);
				
                // None changes nothing here. Frame locks the overall frame width and height,
                // skipping any that are missing. Every other type opens the TipToTip width and
                // height, plus Short Side when true geometry applies, passing false as the second
                // argument, and then renames the tip-to-tip dimensions for that type.
                switch (eTipToTipType)
				{
                    case TipToTipTypes.None:
					case TipToTipTypes.Frame:
                        if (eTipToTipType == TipToTipTypes.Frame)
                        {
							Dimension oTipToTipHeight = SourceWindowset.Dimensions["Overall Frame Height"];
							Dimension oTipToTipWidth = SourceWindowset.Dimensions["Overall Frame Width"];
							if (oTipToTipWidth != null) oTipToTipWidth.Locked = true;
							if (oTipToTipHeight != null) oTipToTipHeight.Locked = true;
                        }
						break;
                        
                    default:
						SetWindowsetDimensionAvailabilityStandard(SourceWindowset.GrowSize, false, SourceWindowset.Dimensions["TipToTip Width"], true);
						SetWindowsetDimensionAvailabilityStandard(SourceWindowset.GrowSize, false, SourceWindowset.Dimensions["TipToTip Height"], true);
						if (offsetSidesUseTrueGeometry) SetWindowsetDimensionAvailabilityStandard(SourceWindowset.GrowSize, false, SourceWindowset.Dimensions["TipToTip Short Side"], true);
                        FilterCornerUnitTipToTipDimensions(SourceWindowset);
						UpdateTipToTipDimensionDisplayNames(eTipToTipType, SourceWindowset.Dimensions, oWFSettings);
                        break;                
				} // Select -Case


                // This runs for every type, None and Frame included, since the display-only
                // dimensions belong to the other available types rather than to the active one.
                ShowReadOnlyTipToTipDimensionsForAvailableMeasurementTypes(eTipToTipType, SourceWindowset.Dimensions, offsetSidesUseTrueGeometry);


				// Both wood product types replace "Frame" with "Sash" in every dimension display
				// name and in the "Frame Size" answer of the measurement-type question. This comes
				// after UpdateTipToTipDimensionDisplayNames, so the generated names are rewritten
				// too. For example, "Overall Frame Width" becomes "Overall Sash Width", and a
				// second pass finds no "Frame" left to replace.
				switch (SourceWindowset.ProductType)
				{
					case WeltaRia.ProductTypes.SH_Wood:
					case WeltaRia.ProductTypes.CN_Wood:
						foreach (Dimension s in SourceWindowset.Dimensions)
						{
							if (s.DisplayName.Contains("Frame"))
							{
								s.DisplayName = s.DisplayName.Replace("Frame", "Sash");
							}

							//-- If it is the tip to tip question, rename its frame size answer as well.
							if (s.BackendName == "TipToTip Measurement Type")
							{
								Answer oHack = s.Answers["Frame Size"];
								if (oHack != null)
								{
									oHack.DisplayName = oHack.DisplayName.Replace("Frame", "Sash");
								}
							}
						}
						break;
				}

				// Kub_Unit configurations get an extra filtering pass from SkywallUnit after the
				// general rules and before call sizes.
				if (SourceWindowset.ProductConfiguration == WeltaRia.ProductConfigurations.Kub_Unit)
				{
					SkywallUnit.FilterWindowsetDimensions(SourceWindowset);
				}

				Dimension oCallWidth = SourceWindowset.Dimensions["Overall Call Width"];
				Dimension oCallHeight = SourceWindowset.Dimensions["Overall Call Height"];
				// Call-size handling runs only when the windowset has both Overall Call Width and
				// Height.
				if (oCallWidth != null && oCallHeight != null)
				{
                    CallSizeFilteringWindowset(SourceWindowset);                    

                    // The type is read again after CallSizeFilteringWindowset instead of reusing
                    // eTipToTipType from step 7.
                    TipToTipTypes eTTMeasType = SharedLibrary.GetTipToTipType(SourceWindowset.Dimensions);
					// By default this is false only for a non-grow Rectangle_FixedAndCasement with
					// no tip-to-tip type. A grow size, any other shape, or any tip-to-tip type
					// makes it true.
					bool bIsTrue = SourceWindowset.GrowSize || SourceWindowset.Shape != WeltaRia.WindowTypes.Rectangle_FixedAndCasement || eTTMeasType != TipToTipTypes.None;
					
					// In the Dealer, InHome and InStore workflows the default is replaced by
					// whether the windowset uses call sizes, negated. Other workflows keep the
					// value computed above.
					switch (oWFSettings.CurrentWorkFlow)
					{
						case DimensionWorkflowSettingsTS.WorkflowTypes.Dealer:
						case DimensionWorkflowSettingsTS.WorkflowTypes.InHome:
						case DimensionWorkflowSettingsTS.WorkflowTypes.InStore:
                            bIsTrue = !SharedLibrary.QnAHelpers.UsingWindowsetCallSizes(SourceWindowset); //Template windowsets need to rule overall call sizes
							break;
					}

					// We're in the situation where the call sizes determine the window size so we need to gray out
					// the other sizes.
					if (bIsTrue)
					{
						// Both call dimensions get true in the argument marked Locked and false as
						// the last argument, and the frame sizes are left as earlier steps set
						// them.
						SetWindowsetDimensionAvailabilityStandard(SourceWindowset.GrowSize, /*Locked*/true, oCallWidth, false);
						SetWindowsetDimensionAvailabilityStandard(SourceWindowset.GrowSize, /*Locked*/true, oCallHeight, false);
					}
					else
					{
						// When the call width has visible answers, the call width is opened
						// unlocked. Frame width then gets true as its second argument unless the
						// call width value equals -99. For example, a value of -99 passes false,
						// and any other value passes true.
						if (oCallWidth.Answers.VisibleAnswerCount() > 0)
						{
							SetWindowsetDimensionAvailabilityStandard(SourceWindowset.GrowSize, false, oCallWidth, true);
							SetWindowsetDimensionAvailabilityStandard(SourceWindowset.GrowSize, !(oCallWidth.Value == -99f), SourceWindowset.Dimensions["Overall Frame Width"], true);
						}
						else
						{
							// With no visible call-width answers, frame width is opened with false
							// as its second argument, whatever the call width value is.
							SetWindowsetDimensionAvailabilityStandard(SourceWindowset.GrowSize, false, SourceWindowset.Dimensions["Overall Frame Width"], true);
						}

						// Height follows the same rule as width, using the call height value.
						if (oCallHeight.Answers.VisibleAnswerCount() > 0)
						{
							SetWindowsetDimensionAvailabilityStandard(SourceWindowset.GrowSize, false, oCallHeight, true);
							SetWindowsetDimensionAvailabilityStandard(SourceWindowset.GrowSize, !(oCallHeight.Value == -99f), SourceWindowset.Dimensions["Overall Frame Height"], true);
						}
						else
						{
							SetWindowsetDimensionAvailabilityStandard(SourceWindowset.GrowSize, false, SourceWindowset.Dimensions["Overall Frame Height"], true);
						}
					}
				}


				//---STEP 8: Now do application specific stuff.
				switch (oWFSettings.CurrentWorkFlow)
				{
					// Dealer uses the vendor pass alone. InHome and InStore first run the shared
					// DimensionWF pass and then their own, so the workflow-specific pass runs last
					// and can override the shared one. Any other workflow gets no extra pass.
					case DimensionWorkflowSettingsTS.WorkflowTypes.Dealer:
						VendorWF_StandardWindowsetDimensionFiltering(SourceWindowset, oWFSettings);
						break;

					case DimensionWorkflowSettingsTS.WorkflowTypes.InHome:
						DimensionWF_StandardWindowsetDimensionFiltering(SourceWindowset);
						InHomeWF_StandardWindowsetDimensionFiltering(SourceWindowset);
						break;

                    case DimensionWorkflowSettingsTS.WorkflowTypes.InStore:
						DimensionWF_StandardWindowsetDimensionFiltering(SourceWindowset);
						InStoreWF_StandardWindowsetDimensionFiltering(SourceWindowset, oWFSettings);
						break;
				}//application


                //---STEP 9: Synchronize from the ADP if need be.
                if (SharedLibrary.IsWindowsetADPSynced(SourceWindowset, SharedLibrary.ADPSyncLevels.Dimensions))
				{
					((AAdvacnedDrawingParametric)SourceWindowset.ADP).FilterAssignedDimensions();
					// The cast on the line above throws InvalidCastException if ADP is some other
					// type. KeepGrowVisible is cleared only when the windowset is synced at the
					// Dimensions level.
					SourceWindowset.KeepGrowVisible = false;
				}

                // SourceWindowset is passed by ref, so if this call assigns a different windowset,
                // the split and corner-unit filtering below act on that new reference.
                WindowsetDimensionFiltering(ref SourceWindowset);

			} // Valid dimension setup
			else
			{
				// The exception leaves any dimension changes made in step 1 in place.
				throw SharedLibrary.GenerateStandardPKError("The assigned dimension for this windowset's shape is not valid.");
			}

            // Split filtering comes after all other steps so it reads the final TipToTip
            // Measurement Type answer.
            SplitDimensionLogic(SourceWindowset);

			FilterCornerUnitWindowsetDimensions(SourceWindowset);
        }

        /// <summary>
        /// Decides which "Split Dimension" answers are shown and whether the question itself
        /// appears. Nothing happens if the windowset is null or has no Split Dimension.
        /// </summary>
        public void SplitDimensionLogic(AWindowset Sourcewindowset)
        {
            if ((Sourcewindowset != null))
            {
                if ((Sourcewindowset.Dimensions["Split Dimension"] != null))
                {
                    bool bCallSize = false;
                    Dimension oSplitDim = Sourcewindowset.Dimensions["Split Dimension"];

                    Dimension oMeasurementType = Sourcewindowset.Dimensions["TipToTip Measurement Type"];
                    bCallSize = false;
                    // A missing measurement-type question or a missing current answer counts as
                    // not measuring by call size.
                    if (oMeasurementType != null && oMeasurementType.CurrentAnswer != null)
                    {
                        string sCurrentAnswerMeasurementType = oMeasurementType.CurrentAnswer.BackendName;
                        if (sCurrentAnswerMeasurementType == "Call Size")
                        {
                            bCallSize = true;
                        }
                    }
                    // Under call size, every answer, blank ones included, is hidden. Otherwise,
                    // custom answers are always shown, blank answers keep the visibility they
                    // already had, and all other answers are checked against the window count and
                    // their total.
                    foreach (Answer ans in oSplitDim.Answers)
                    {
                        if (bCallSize)
                        {
                            //If we are measuring by call size, we'll want to hide all the splits
                            ans.Visible = false;
                        }
                        else
                        {
                            if ((ans.BackendName.Contains("Custom")))
                            {
                                //Show Custom Split Answers
                                ans.Visible = true;
                            }
                            else if (!ans.BackendName.Contains("Custom") && !ans.IsBlankAnswer())
                            {
                                // Spaces are removed and the name is split on '-'. For example,
                                // "1/2 - 1/2" becomes "1/2-1/2" and splits into two parts.
                                string[] sArr = ans.BackendName.Replace(" ", "").Split('-');

                                // We also need to filter by the number of windows.
                                if (sArr.Length != Sourcewindowset.Windows.Count)
                                {
                                    // The number of parts must equal the number of windows, so the
                                    // example above is shown only for a two-window set.
                                    ans.Visible = false;
                                }
                                else
                                {
                                    ans.Visible = true;
                                }

                                // we need to filter out splits that don't add up to the total frame size (HA-000512)
                                float fTotal = 0;
                                foreach (string s in sArr)
                                {
                                    string str = s.Replace(" ", "");
                                    float temp = GeneralMath.ConvertFractionToDecimal(str);
                                    fTotal += temp;
                                }
                                // The sum is rounded with 120/15360 (that is, 1/128) as the second
                                // argument and must equal exactly 1. Parts that total two thirds,
                                // for example, fail this check and are hidden.
                                if (GeneralMath.Round(fTotal, (float)(120.0 / 15360.0)) != 1)
                                {
                                    ans.Visible = false;
                                }
                            }

                        }

                    }

                    // The question is only switched on here and never switched off in this branch.
                    // An earlier hidden state is therefore kept only when no answers are visible,
                    // which the else branch handles.
                    int viscount = oSplitDim.Answers.VisibleAnswerCount();
                    if (viscount > 0)
                    {
                        oSplitDim.Visible = true;
                    }
                    if (oSplitDim.Answers != null && viscount > 0)
                    {
                        // Validation runs before the Custom-99 check, so that check reads the
                        // current answer as the validation left it.
                        SharedLibrary.QnAHelpers.ValidateCurrentAnswerShared(oSplitDim, SharedLibrary.IsNomenclatureBrand(this));

                        //  Hide the question when only blank or custom splits are available.
                        if (viscount <= 2 && oSplitDim.CurrentAnswer != null
                            && oSplitDim.CurrentAnswerBackendName == "Custom-99" && oSplitDim.CurrentAnswer.Visible == true)
                        {
                            // The question is hidden once the visible blank and Custom-99 answers
                            // account for all visible answers. For example, visible {blank,
                            // Custom-99} counts 2 of 2 and is hidden, while visible {Custom-99,
                            // "1/2-1/2"} counts 1 of 2 and stays shown.
                            int filterInvalid = 0;
                            foreach (Answer oAnswer in oSplitDim.Answers)
                            {
                                if (oAnswer.Visible && (oAnswer.IsBlankAnswer() || oAnswer.BackendName == "Custom-99"))
                                {
                                    filterInvalid += 1;
                                    if (filterInvalid == viscount)
                                    {
                                        oSplitDim.Visible = false;
                                        break;
                                    }
                                }
                            }
                        }
                    }
                    else
                    {
                        // The question is hidden when no answer is visible.
                        oSplitDim.Visible = false;
                    }
                }
            }
        }

        /// <summary>
        /// For each measurement type that GetTipToTipTypesForDisplayOnly returns, other than None,
        /// Frame and the active type, this shows that type's display-only width and height as
        /// visible and locked, plus its short side when requested. Dimensions that
        /// FindTipToTipDisplayOnlyDimension does not find are skipped.
        /// </summary>
        private void ShowReadOnlyTipToTipDimensionsForAvailableMeasurementTypes(TipToTipTypes tipToTipType, DimensionList dimensions, bool showTipToTipShortSide)
        {
            foreach (TipToTipTypes ttType in GetTipToTipTypesForDisplayOnly(dimensions))
            {
                switch (ttType)
                {
                    case TipToTipTypes.None:
                    case TipToTipTypes.Frame:
                        //Do nothing
                        break;
                    default:
                        // The active type is skipped because its dimensions are the editable ones.
                        // For example, if the list holds the active type and one other, only the
                        // other type's read-only dimensions appear.
                        if (ttType != tipToTipType)
                        {
                            Dimension readOnlyDim = SharedLibrary.QnAHelpers.FindTipToTipDisplayOnlyDimension(dimensions, ttType, MeasurementTypes.Width);
                            if (readOnlyDim != null)
                            {
                                readOnlyDim.Visible = true;
                                readOnlyDim.Locked = true;
                            }
                            readOnlyDim = SharedLibrary.QnAHelpers.FindTipToTipDisplayOnlyDimension(dimensions, ttType, MeasurementTypes.Height);
                            if (readOnlyDim != null)
                            {
                                readOnlyDim.Visible = true;
                                readOnlyDim.Locked = true;
                            }
                            if (showTipToTipShortSide)
                            {
                                readOnlyDim = SharedLibrary.QnAHelpers.FindTipToTipDisplayOnlyDimension(dimensions, ttType, MeasurementTypes.ShortSide);
                                if (readOnlyDim != null)
                                {
                                    readOnlyDim.Visible = true;
                                    readOnlyDim.Locked = true;
                                }

                            }
                        }
                        break;
                }
            }

        }

		/// <summary>
		/// Renames the tip-to-tip dimensions to include the identifier of the active measurement
		/// type. It is called only from the branch for types other than None and Frame.
		/// </summary>
		private void UpdateTipToTipDimensionDisplayNames(WeltaRia.TipToTipTypes eTipToTipType, WeltaRia.DimensionList Dimensions, DimensionWorkflowSettingsTS oWFSettings)
		{
			// If the identifier comes back null or empty, no names are changed.
			string sTTType = GetTipToTipIdentifierString(eTipToTipType, true, oWFSettings);
			if (!string.IsNullOrEmpty(sTTType))
			{
				foreach (Dimension oDim in Dimensions)
				{
					// Only the eleven backend names listed below are renamed. Each new display
					// name is built from its backend name and the identifier, so it does not
					// depend on the name it had before.
					switch (oDim.BackendName)
					{
						case "TipToTip Width":
						case "TipToTip Height":
						case "TipToTip Short Side":
						case "TipToTip Head Length":
						case "TipToTip Radius":
						case "TipToTip Minor Radius":
						case "TipToTip Major Radius":
						case "Desired TipToTip Width":
						case "Desired TipToTip Height":
						case "TipToTip Side 1 Width":
						case "TipToTip Side 2 Width":
							oDim.DisplayName = SharedLibrary.QnAHelpers.FormatTipToTipDimensionName(oDim.BackendName, sTTType, false);
							break;
					}
				}
			}
		}
	}
}
