/*
 * Reconciles a pane's custom-specify grille spacing answers with the extents that GetDOWidth and
 * GetDOHeight report. ValidateSpecifyOptions reads the span counts and the numbered
 * "Vertical/Horizontal Changed" flags from oGlass.Questions, converts each "Specify" answer into a
 * gap between neighbouring bars, keeps the flagged answers and shares the remaining room evenly
 * among the rest, then writes the answers and flags back. The baseline and unit coordinate types
 * instead cascade evenly spaced coordinates when nothing is flagged. When every answer is flagged
 * or no room is left it clears the flags and calls itself again, with the shared
 * RecallValidateSpecifyOptions field limiting how deep that goes.
 */
using System;
using System.Windows.Forms;
using Microsoft.VisualBasic;


namespace WeltaRia.GrillePattern
{
    public partial class GP1: clsGrillePattern
    {
        /// <summary>
        /// oChangedQ is the question whose change prompted this check, and oPrevChangedQ supplies a
        /// name and a value that are compared with the current specify answer. The nested calls
        /// below pass null for both.
        /// </summary>
        private void ValidateSpecifyOptions(
            Glass  oGlass , 
            Question  oChangedQ = null, 
            Question  oPrevChangedQ = null)
		{
			// The extents are filled by reference at the GetDOWidth and GetDOHeight calls, and
			// f_MaxBarThickness is filled by each PopulateBarThicknesses call.
			float DOLeft = 0, DOTop = 0, DORight = 0, DOBottom = 0, f_MaxBarThickness = 0;
			bool[] b_Vchg = null;
			bool[] b_Hchg = null;
			float[] f_BarThick;
			float[] f_Specify;
			float f_TotalSpecified;
			int i_Q;
			float f_ChgValAmnt = (float)0.0;
			int i_NoChoices;
			int U;
			float f_SpaceLeft;
			int i_NoChanged;
			bool b_AssumeTrueChanges;
			bool b_NoneChanged;
			bool b_PerformValidationOnly = false;
			f_BarThick = null;
			float f_BarThickness;

			f_BarThickness = 0;
			
			// Equal_CenterLines gives a thickness of 0 and Equal_Daylights takes
			// Grilleapp.BarThickness. Any other division type also stays at 0. The value is passed
			// to every PopulateBarThicknesses call.
			if ((JoineryI.DivisionType == DivisionType.Equal_CenterLines))
			{
				f_BarThickness = 0;
			}
			else if ((JoineryI.DivisionType == DivisionType.Equal_Daylights)) 
			{
				f_BarThickness = (float)Grilleapp.BarThickness;
			}
		
			// Further down, DORight and DOBottom serve as the total length the spans must share,
			// while DOLeft and DOTop serve as offsets against the glass or window origin.
			GetDOWidth(oGlass , window , ref DOLeft , ref DORight , ref  JoineryI);
			GetDOHeight(oGlass , window , ref DOTop , ref DOBottom , ref  JoineryI);
			
			// Both arrays are still null at this point, so this always allocates one-element
			// arrays. They are replaced at full size before the main work.
			if (b_Vchg == null | b_Hchg == null)
			{
				b_Vchg = new bool[1];
				b_Hchg = new bool[1];
			}
			
			int iNumSpans, iNumBars;
			// Under a Daylight_Opening reference the counts are the answers as entered; otherwise
			// one is added. For example, Number Wide 3 gives 3 spans in the first case and 4 in
			// the second. Math.Round rounds halves to even, so 2.5 becomes 2.
			if (JoineryI.WideHighReference == WideHighReference.Daylight_Opening) 
			{
				iNumSpans = (int)Math.Round(oGlass.Questions["Number Wide"].CurrentFloatValue);
				iNumBars = (int)Math.Round(oGlass.Questions["Number High"].CurrentFloatValue);
			}
			else 
			{
				iNumSpans = (int)Math.Round(oGlass.Questions["Number Wide"].CurrentFloatValue) + 1;
				iNumBars = (int)Math.Round(oGlass.Questions["Number High"].CurrentFloatValue) + 1;
			}
			
			// Because && binds tighter than |, this reads as (the changed question is the specify
			// type) or (it is the specify direction and a previous question was supplied).
			if (oChangedQ != null  &&  oChangedQ.BackendName == "Custom Specify Type" | oChangedQ.BackendName == "Custom Specify Direction" && !(oPrevChangedQ==null)) 
			{
				bool b_ReversedType;
				b_ReversedType = false;
				// A change counts as reversed when the type switches either way between the two
				// daylight wordings, or when the direction flips between "Top to Bottom" and
				// "Bottom to Top".
				if (oChangedQ.CurrentStringValue == "Daylight Opening (Left to Right, Top to Bottom)" & oPrevChangedQ.CurrentStringValue == "Daylight Opening") 
				{
					b_ReversedType = true;
				}
				else if (oChangedQ.CurrentStringValue == "Daylight Opening" & oPrevChangedQ.CurrentStringValue == "Daylight Opening (Left to Right, Top to Bottom)") 
				{
					b_ReversedType = true;
				}
				else if (oChangedQ.BackendName == "Custom Specify Direction" && Strings.InStr(oChangedQ.CurrentStringValue, "Top to Bottom") > 0 & Strings.InStr(oPrevChangedQ.CurrentStringValue, "Bottom to Top") > 0 | Strings.InStr(oPrevChangedQ.CurrentStringValue, "Top to Bottom") > 0 & Strings.InStr(oChangedQ.CurrentStringValue, "Bottom to Top") > 0) 
				{
					b_ReversedType = true;
				}
				
				if (b_ReversedType) 
				{
					// For the baseline and unit coordinate types the array gets upper bound
					// iNumBars - 1, one flag per coordinate. The other types get upper bound
					// iNumBars, one flag per span. Index 0 is never used.
					if (oGlass.Questions["Custom Specify Type"].CurrentStringValue == "CL Coordinates from OS Glass (Baseline)" | oGlass.Questions["Custom Specify Type"].CurrentStringValue == "CL Coordinates from OS Unit") 
					{
						b_Hchg = new bool[iNumBars - 1 + 1];
					}
					else 
					{
						b_Hchg = new bool[iNumBars + 1];
					}
					
					// The first loop reads every flag before the second loop writes any. This
					// keeps the mirroring from reading a value that has already been overwritten.
					for (i_Q = 1; i_Q <= b_Hchg.GetUpperBound(0); i_Q++) 
					{
						if (oGlass.Questions["Horizontal Changed " + i_Q.ToString()] != null) 
						{
							if (oGlass.Questions["Horizontal Changed " + i_Q.ToString()].CurrentStringValue == "True") 
							{
								b_Hchg[i_Q] = true;
							}
							else 
							{
								b_Hchg[i_Q] = false;
							}
						}
					}
					for (i_Q = 1; i_Q <= b_Hchg.GetUpperBound(0); i_Q++) 
					{
						if (oGlass.Questions["Horizontal Changed " + i_Q.ToString()] != null) 
						{
							// Question i receives the flag from the opposite end. With an upper
							// bound of 3, question 1 gets flag 3, question 2 keeps flag 2 and
							// question 3 gets flag 1.
							oGlass.Questions["Horizontal Changed " + i_Q.ToString()].CurrentStringValue = b_Hchg[b_Hchg.GetUpperBound(0) - (i_Q - 1)].ToString();
						}
					}
					
					// SetSpecifyValues runs only after the flags have been mirrored. The
					// horizontal flags are read again from the questions further down, so the
					// mirrored state is what the rest of this method sees.
					this.SetSpecifyValues(oGlass);
				}
			}

			// The prairie preset forces the continuous glass type with checkrail bar 3 and flags
			// every value it sets. With Width 30, Vert 4, Height 40 and Horz 3, the vertical
			// answers are 4 and 22 and the horizontal answers are 3, 14, 3, 3 and 14.
			if (JoineryI.PatternType == PatternTypes.PrairieSDH) 
			{
				if (!Information.IsNothing(oGlass)) 
				{
					if (JoineryI.PrairieSize_Vert > 0 & JoineryI.PrairieSize_Horz > 0) 
					{
						oGlass.Questions["Custom Specify Type"].CurrentAnswer = ( Answer ) oGlass.Questions["Custom Specify Type"].Answers["CL Coordinates from OS Glass (Continuous)"];
						oGlass.Questions["Checkrail Bar Number"].CurrentAnswer = ( Answer ) oGlass.Questions["Checkrail Bar Number"].Answers["3"];
						oGlass.Questions["Vertical Specify 1"].CurrentFloatValue = JoineryI.PrairieSize_Vert;
						oGlass.Questions["Vertical Changed 1"].CurrentStringValue = "True";
						oGlass.Questions["Vertical Specify 2"].CurrentFloatValue = oGlass.Width - JoineryI.PrairieSize_Vert * 2;
						oGlass.Questions["Vertical Changed 2"].CurrentStringValue = "True";
						oGlass.Questions["Horizontal Specify 1"].CurrentFloatValue = JoineryI.PrairieSize_Horz;
						oGlass.Questions["Horizontal Changed 1"].CurrentStringValue = "True";
						oGlass.Questions["Horizontal Specify 2"].CurrentFloatValue = oGlass.Height / 2 - JoineryI.PrairieSize_Horz * 2;
						oGlass.Questions["Horizontal Changed 2"].CurrentStringValue = "True";
						oGlass.Questions["Horizontal Specify 3"].CurrentFloatValue = JoineryI.PrairieSize_Horz;
						oGlass.Questions["Horizontal Changed 3"].CurrentStringValue = "True";
						oGlass.Questions["Horizontal Specify 4"].CurrentFloatValue = JoineryI.PrairieSize_Horz;
						oGlass.Questions["Horizontal Changed 4"].CurrentStringValue = "True";
						oGlass.Questions["Horizontal Specify 5"].CurrentFloatValue = oGlass.Height / 2 - JoineryI.PrairieSize_Horz * 2;
						oGlass.Questions["Horizontal Changed 5"].CurrentStringValue = "True";
					}
				}
			}
			else if (JoineryI.PatternType == PatternTypes.PerimeterSDH) 
			{
				// The perimeter preset uses checkrail bar 2 and three horizontal answers. With
				// Height 40 and Horz 3 they are 3, 17 and 17; the vertical answers follow the
				// prairie formula.
				if (!Information.IsNothing(oGlass) && JoineryI.PrairieSize_Vert > 0 & JoineryI.PrairieSize_Horz > 0) 
				{
					oGlass.Questions["Custom Specify Type"].CurrentAnswer =  ( Answer ) oGlass.Questions["Custom Specify Type"].Answers["CL Coordinates from OS Glass (Continuous)"];
					oGlass.Questions["Checkrail Bar Number"].CurrentAnswer = ( Answer ) oGlass.Questions["Checkrail Bar Number"].Answers["2"];
					oGlass.Questions["Vertical Specify 1"].CurrentFloatValue = JoineryI.PrairieSize_Vert;
					oGlass.Questions["Vertical Changed 1"].CurrentStringValue = "True";
					oGlass.Questions["Vertical Specify 2"].CurrentFloatValue = oGlass.Width - JoineryI.PrairieSize_Vert * 2;
					oGlass.Questions["Vertical Changed 2"].CurrentStringValue = "True";
					oGlass.Questions["Horizontal Specify 1"].CurrentFloatValue = JoineryI.PrairieSize_Horz;
					oGlass.Questions["Horizontal Changed 1"].CurrentStringValue = "True";
					oGlass.Questions["Horizontal Specify 2"].CurrentFloatValue = oGlass.Height / 2 - JoineryI.PrairieSize_Horz;
					oGlass.Questions["Horizontal Changed 2"].CurrentStringValue = "True";
					oGlass.Questions["Horizontal Specify 3"].CurrentFloatValue = oGlass.Height / 2 - JoineryI.PrairieSize_Horz;
					oGlass.Questions["Horizontal Changed 3"].CurrentStringValue = "True";
				}
			}
			
			// Validation-only mode clears every vertical flag. It applies when the division type
			// has no "Specify" in its text and AlwaysUseCustomSpecify is off, or when it does
			// mention Specify and the change was to Number Wide.
			if (Strings.InStr(oGlass.Questions["Grille Division Type"].CurrentStringValue, "Specify") <= 0) {
				if (!JoineryI.AlwaysUseCustomSpecify) 
				{
					b_PerformValidationOnly = true;
				}
			}
			else {
				if (oChangedQ != null  &&  oChangedQ.BackendName == "Number Wide") 
				{
					b_PerformValidationOnly = true;
				}
			}
			
			
			// Check Vertical Changed's
			b_Vchg = new bool[iNumSpans + 1];
			
			if (b_PerformValidationOnly) 
			{
				// Set all VChanged
				for (i_Q = 1; oGlass.Questions["Vertical Changed " + (i_Q).ToString()] != null; i_Q++) 
				{
					oGlass.Questions["Vertical Changed " + i_Q.ToString()].CurrentStringValue = "False";
				}
			}
			
			// Positions with no matching question keep the default false. Index 0 is never used.
			for (i_Q = 1; i_Q <= b_Vchg.GetUpperBound(0); i_Q++) 
			{
				if (oGlass.Questions["Vertical Changed " + i_Q.ToString()] != null) 
				{
					if (oGlass.Questions["Vertical Changed " + i_Q.ToString()].CurrentStringValue == "True") 
					{
						b_Vchg[i_Q] = true;
					}
					else 
					{
						b_Vchg[i_Q] = false;
					}
				}
			}

			/// Check Horizontal Changed's

			b_PerformValidationOnly = false;
			// Same rule as for the verticals, except that a change to Number High triggers it.
			if (Strings.InStr(oGlass.Questions["Grille Division Type"].CurrentStringValue, "Specify") <= 0) 
			{
				if (!(JoineryI.AlwaysUseCustomSpecify)) 
				{
					b_PerformValidationOnly = true;
				}
			}
			else if ((oChangedQ != null  &&  oChangedQ.BackendName == "Number High")) 
			{
				b_PerformValidationOnly = true;
			}
			
			
			// Check Horizontal Changed's
			b_Hchg = new bool[iNumBars + 1];
			
			// Clears every "Horizontal Changed" question until the lookup returns null, before the
			// flags are read back into b_Hchg.
			if (b_PerformValidationOnly) 
			{
				// Set all HChanged
				for (i_Q = 1; oGlass.Questions["Horizontal Changed " + (i_Q).ToString()] != null; i_Q++) 
				{
					oGlass.Questions["Horizontal Changed " + i_Q.ToString()].CurrentStringValue = "False";
				}
			}

			for (i_Q = 1; i_Q <= b_Hchg.GetUpperBound(0); i_Q++) 
			{
				if (oGlass.Questions["Horizontal Changed " + i_Q.ToString()] != null) 
				{
					if (oGlass.Questions["Horizontal Changed " + i_Q.ToString()].CurrentStringValue == "True") 
					{
						b_Hchg[i_Q] = true;
					}
					else 
					{
						b_Hchg[i_Q] = false;
					}
				}
			}
			
			// The edited specify answer counts as flagged even if its Changed question said
			// "False". The strict < test means the answer at the array's upper bound is never
			// flagged here. With 4 spans, editing Vertical Specify 4 sets no flag.
			if ((oChangedQ != null)) 
			{
				if (Strings.InStr(oChangedQ.BackendName, "Vertical") > 0) 
				{
					for (i_Q = 1; oGlass.Questions["Vertical Specify " + i_Q.ToString()] != null; i_Q++) 
					{
						if ("Vertical Specify " + i_Q.ToString() == oChangedQ.BackendName && i_Q < b_Vchg.GetUpperBound(0)) 
						{
							// The specify spacing changed was one of the underlying questions 
							b_Vchg[i_Q] = true;
							break;
						}
					}
				}
				if (Strings.InStr(oChangedQ.BackendName, "Horizontal") > 0) 
				{
					for (i_Q = 1; oGlass.Questions["Horizontal Specify " + i_Q.ToString()] != null; i_Q++) 
					{
						if ("Horizontal Specify " + i_Q.ToString() == oChangedQ.BackendName && i_Q < b_Hchg.GetUpperBound(0)) 
						{
							// The specify spacing changed was one of the underlying questions 
							b_Hchg[i_Q] = true;
							break;
						}
					}
				}
			}
			
			/// Check common custom specify DDL's

			string sCSType;
			string sCSDir;
			// With no direction question, the direction defaults to bottom-to-top, except for the
			// daylight type whose wording says top to bottom.
			sCSType = oGlass.Questions["Custom Specify Type"].CurrentStringValue;
			if (oGlass.Questions["Custom Specify Direction"] != null) 
			{
				sCSDir = oGlass.Questions["Custom Specify Direction"].CurrentStringValue;
			}
			else 
			{
				sCSDir = "Left to Right, Bottom to Top";
				if (sCSType == "Daylight Opening (Left to Right, Top to Bottom)") 
				{
					sCSDir = "Left to Right, Top to Bottom";
				}
			}
			
			// Any type text other than the seven listed cases changes no spacing here. Only the
			// flag write-back at the end runs for it.
			switch (sCSType)
			{
				case "Daylight Opening":
				case "Daylight Opening (Left to Right, Top to Bottom)":
				case "CL Coordinates from OS Glass (Continuous)":
				case "CL Coordinates from OS Unit (Continuous)":
					{

						/// Codes
						/// 
						/// Go through each V (column)
						/// 	if b_Vchg, add my specifys to total (total only needed as a WILD backup)
						/// 	if not b_Vchg, assume it is blank, add it to number blank
						/// If all blank, spread evenly.  If some blank, leave total minus blank total, evenly spread remainder
						
						i_NoChoices = iNumSpans;
						// In this group, both daylight wordings contain "Daylight", the continuous
						// glass type contains "Glass", and the continuous unit type contains
						// neither. That unit type therefore takes the window-based branches
						// throughout.
						f_Specify = new float[i_NoChoices + 1];
                        // The returned thicknesses are indexed per bar. Span i is bounded by
                        // entries i - 2 and i - 1, and the end spans use entry 0 or the last
                        // entry.
                        f_BarThick = PopulateBarThicknesses(oGlass, ref JoineryI, "Vertical" , iNumSpans - 2, f_BarThickness, ref f_MaxBarThickness);
						// Daylight answers are used as entered. For the coordinate types, interior
						// spans lose half of each bounding bar; for example, 12 between two bars 1
						// thick becomes 11. The end spans are also shifted by the offset between
						// the glass or window origin and DOLeft.
						for (i_Q = 1; i_Q <= f_Specify.GetUpperBound(0); i_Q++) 
						{
							if (i_Q == 1) 
							{
								if (((int)Strings.InStr(sCSType, "Daylight") > 0)) 
								{
									f_Specify[i_Q] = oGlass.Questions["Vertical Specify " + i_Q.ToString()].CurrentFloatValue;
								}
								else if (((int)Strings.InStr(sCSType, "Glass") > 0)) 
								{
									f_Specify[i_Q] = oGlass.Questions["Vertical Specify " + i_Q.ToString()].CurrentFloatValue + oGlass.StartX - DOLeft - f_BarThick[i_Q - 1] / 2;
								}
								else 
								{
									f_Specify[i_Q] = oGlass.Questions["Vertical Specify " + i_Q.ToString()].CurrentFloatValue + window.StartX - DOLeft - f_BarThick[i_Q - 1] / 2;
								}
							}
							else if (i_Q == f_Specify.GetUpperBound(0)) 
							{
								if (Strings.InStr(sCSType, "Daylight") > 0) 
								{
									f_Specify[i_Q] = oGlass.Questions["Vertical Specify " + i_Q.ToString()].CurrentFloatValue;
								}
								else if (Strings.InStr(sCSType, "Glass") > 0) 
								{
									f_Specify[i_Q] = oGlass.Questions["Vertical Specify " + i_Q.ToString()].CurrentFloatValue + (DOLeft + DORight) - oGlass.StartX - oGlass.Width - f_BarThick[f_BarThick.GetUpperBound(0)] / 2;
								}
								else 
								{
									f_Specify[i_Q] = oGlass.Questions["Vertical Specify " + i_Q.ToString()].CurrentFloatValue + (DOLeft + DORight) - window.StartX - window.Width - f_BarThick[f_BarThick.GetUpperBound(0)] / 2;
								}
							}
							else 
							{
								if (Strings.InStr(sCSType, "Daylight") > 0) 
								{
									f_Specify[i_Q] = oGlass.Questions["Vertical Specify " + i_Q.ToString()].CurrentFloatValue;
								}
								else if (Strings.InStr(sCSType, "Glass") > 0) 
								{
									f_Specify[i_Q] = oGlass.Questions["Vertical Specify " + i_Q.ToString()].CurrentFloatValue - (f_BarThick[i_Q - 1] / 2 + f_BarThick[i_Q - 2] / 2);
								}
								else 
								{
									f_Specify[i_Q] = oGlass.Questions["Vertical Specify " + i_Q.ToString()].CurrentFloatValue - (f_BarThick[i_Q - 1] / 2 + f_BarThick[i_Q - 2] / 2);
								}
							}
							
							/// Can't allow a specify amount less than MinDLO, this helps prevent AutoMMS
							/// from getting trapped
							
							if (f_Specify[i_Q] < JoineryI.MinDLODistance) 
							{
								// w/out .5 constraint, the value of zero was
								// an escape clause for the goofed specify situation.
								if (JoineryI.CustomSpecifyAllowZeroDLO) 
								{
									// When zero is allowed, an exact 0 is accepted as deliberate
									// and does not trigger the restore. Any other value below
									// MinDLODistance does.
									b_AssumeTrueChanges = !(f_Specify[i_Q] == 0);
								}
								else 
								{
									b_AssumeTrueChanges = true;
								}
								// The previous value is restored only when oPrevChangedQ names
								// this exact answer and differs from it. After the restore the two
								// values match, so repeating index i_Q recomputes it once and then
								// moves on. For example, 0.5 entered over a previous 3 reverts to
								// 3.
								if (b_AssumeTrueChanges && !(oPrevChangedQ == null)  &&  oPrevChangedQ.BackendName == "Vertical Specify " + i_Q.ToString() && oGlass.Questions["Vertical Specify " + i_Q.ToString()].CurrentFloatValue != oPrevChangedQ.CurrentFloatValue) 
								{
									oGlass.Questions["Vertical Specify " + i_Q.ToString()].CurrentFloatValue = oPrevChangedQ.CurrentFloatValue;
									i_Q--;
									// repeat loop
								}
							}
						}
						
						// Only flagged spans count toward the total. The sum is what the unflagged
						// spans must leave room for.
						f_TotalSpecified = 0;
						i_NoChanged = 0;
						
						for (i_Q = 1; i_Q <= b_Vchg.GetUpperBound(0); i_Q++) 
						{
							if (b_Vchg[i_Q]) 
							{
								f_TotalSpecified = f_TotalSpecified + f_Specify[i_Q];
								// In daylight terms with centerline division, each flagged end
								// span also claims half of its outer bar, and each interior span
								// claims one full bar, so the total is measured like the extent.
								if (JoineryI.DivisionType == DivisionType.Equal_CenterLines & Strings.InStr(sCSType, "Daylight") > 0) 
								{
									if (i_Q == 1 | i_Q == b_Vchg.GetUpperBound(0)) 
									{
										f_TotalSpecified = f_TotalSpecified + f_BarThick[i_Q == 1 ? 0 : f_BarThick.GetUpperBound(0)] / 2;
									}
									else 
									{
										f_TotalSpecified = f_TotalSpecified + f_BarThick[i_Q - 1];
									}
								}
								else if (JoineryI.DivisionType == DivisionType.Equal_Daylights) 
								{
									// extra amounts because given Specify's are measured
									// from the glass (not the perimeter bar)
								}
								i_NoChanged = i_NoChanged + 1;
							}
						}
						
						// Example: DORight 40, maximum bar 1, and one of four spans flagged at 9
						// under Equal_Daylights. That leaves 30 to share.
						f_SpaceLeft = DORight - f_MaxBarThickness - f_TotalSpecified;

						// The restart happens when more than one span is flagged and every span is
						// flagged, or when no room is left within a positive extent. The flags are
						// cleared and the method calls itself. The RecallValidateSpecifyOptions
						// field keeps that nesting at no more than three calls deep.
						if ((i_NoChanged > 1 & i_NoChanged == i_NoChoices) | (f_SpaceLeft <= 0 & DORight > 0)) 
						{
							//	If first at bottom is > 1 and the same as the Specify (there's one
							//	for each bar) then ALL the answers have been changed on the first 
							//	pass (before sorting) OR there was no room between dividers.
							//  in either case, start over

							b_Vchg = new bool[iNumSpans + 1];
							// Index 0 of the loop maps to question 1, so questions 1 through the
							// upper bound are all reset to "False".
							for (i_Q = 0; i_Q < b_Vchg.GetUpperBound(0); i_Q++) 
							{
								oGlass.Questions["Vertical Changed " + (i_Q + 1).ToString()].CurrentStringValue = "False";
							}
							
							// An outer call sets the field before recursing. The nested call then
							// only goes one level further, with null questions, and only when both
							// questions were supplied to it.
							if (RecallValidateSpecifyOptions) 
							{
								if (oChangedQ != null & oPrevChangedQ != null) 
								{
									ValidateSpecifyOptions(oGlass , null , null);
								}
							}
							else 
							{
								RecallValidateSpecifyOptions = true;
								ValidateSpecifyOptions(oGlass , oChangedQ, oPrevChangedQ);
							}
							RecallValidateSpecifyOptions = false;
							
							return;
						}
						
						// i_NoChanged now counts the unflagged spans that share the space left.
						i_NoChanged = i_NoChoices - i_NoChanged;
						/// got to revalidate number of bars to be spread out
						
						if (i_NoChanged > 0) 
						{
							// Continuing the example, three unflagged spans each get 30 / 3 = 10.
							f_ChgValAmnt = f_SpaceLeft / i_NoChanged;
							for (i_Q = 1; i_Q <= b_Vchg.GetUpperBound(0); i_Q++) 
							{
								/// assign cascaded number for equal amounts
								if (!(b_Vchg[i_Q]) && f_Specify.GetUpperBound(0) >= i_Q) 
								{
									f_Specify[i_Q] = f_ChgValAmnt;
								}
								
								// These branches turn gaps back into answers for every span,
								// flagged or not. For the glass type this exactly undoes the
								// earlier conversion, so flagged answers come back as entered.
								if (Strings.InStr(sCSType, "Daylight") > 0) 
								{
									// If we are holding daylights...
									// must account for the central
									// bar thicknesses
									if (JoineryI.DivisionType == DivisionType.Equal_CenterLines & !(b_Vchg[i_Q])) 
									{
										// Only unflagged daylight spans under centerline division
										// lose bar thickness here. An end span loses half of its
										// outer bar, and an interior span loses one full bar.
										if (i_Q == 1) 
										{
											f_Specify[i_Q] -= f_BarThick[0] / 2;
										}
										else if (i_Q == b_Vchg.GetUpperBound(0)) 
										{
											f_Specify[i_Q] -= f_BarThick[f_BarThick.GetUpperBound(0)] / 2;
										}
										else 
										{
											f_Specify[i_Q] -= f_BarThick[i_Q - 1];
										}
									}
								}
								else if (Strings.InStr(sCSType, "Glass") > 0) 
								{
									if (i_Q == 1) 
									{
										f_Specify[i_Q] = f_Specify[i_Q] - oGlass.StartX + DOLeft + f_BarThick[i_Q - 1] / 2;
									}
									else if (i_Q == b_Vchg.GetUpperBound(0)) 
									{
										f_Specify[i_Q] = f_Specify[i_Q] - (DOLeft + DORight) + oGlass.StartX + oGlass.Width + f_BarThick[f_BarThick.GetUpperBound(0)] / 2;
									}
									else 
									{
										f_Specify[i_Q] = f_Specify[i_Q] + (f_BarThick[i_Q - 1] / 2 + f_BarThick[i_Q - 2] / 2);
									}
								}
								else if (JoineryI.DivisionType == DivisionType.Equal_Daylights) 
								{
									if (i_Q == 1) 
									{
										// Under Equal_Daylights the continuous unit type reverses
										// its conversion using the window origin and half-bar
										// terms, mirroring the glass branch.
										f_Specify[i_Q] = f_Specify[i_Q] - window.StartX + DOLeft + f_BarThick[i_Q - 1] / 2;
									}
									else if (i_Q == b_Vchg.GetUpperBound(0)) 
									{
										f_Specify[i_Q] = f_Specify[i_Q] - (DOLeft + DORight) + window.StartX + window.Width + f_BarThick[f_BarThick.GetUpperBound(0)] / 2;
									}
									else 
									{
										f_Specify[i_Q] = f_Specify[i_Q] + (f_BarThick[i_Q - 1] / 2 + f_BarThick[i_Q - 2] / 2);
									}
								}
								else if (i_Q == 1) 
								{
									// For the continuous unit type under other division types,
									// only the end spans are shifted by the window offset. No bar
									// terms are added back, and interior spans keep their gap
									// value.
									f_Specify[i_Q] = f_Specify[i_Q] - window.StartX + DOLeft;
								}
								else if (i_Q == b_Vchg.GetUpperBound(0)) 
								{
									f_Specify[i_Q] = f_Specify[i_Q] - (DOLeft + DORight) + window.StartX + window.Width;
								}
							}
							// Every span's answer is written, including flagged ones that went
							// through the inverse step.
							for (i_Q = 1; i_Q <= f_Specify.GetUpperBound(0); i_Q++) 
							{
								oGlass.Questions["Vertical Specify " + i_Q.ToString()].CurrentFloatValue = f_Specify[i_Q];
							}
						}
						// The horizontal pass repeats the vertical logic over the bar count, with
						// DOTop and DOBottom in place of DOLeft and DORight. f_MaxBarThickness is
						// refilled here for the horizontal bars.
						f_BarThick = PopulateBarThicknesses(oGlass, ref JoineryI, "Horizontal" , iNumBars - 2, f_BarThickness, ref f_MaxBarThickness);
						i_NoChoices = iNumBars;

						f_Specify = new float[i_NoChoices + 1];
						for (i_Q = 1; i_Q <= f_Specify.GetUpperBound(0); i_Q++) 
						{
							// U is the question number and i_Q is the position along the pass.
							// Bottom-to-top keeps them equal. Otherwise, with an upper bound of 3,
							// position 1 reads question 3.
							if (((int)Strings.InStr(sCSDir, "Bottom to Top") > 0)) 
							{
								U = i_Q;
							}
							else 
							{
								U = f_Specify.GetUpperBound(0) + 1 - i_Q;
							}
							// The end-span tests and bar indices follow the position i_Q, while
							// the answer read and stored is question U. So under top-to-bottom,
							// question U = upper bound takes the first-span offset.
							if (i_Q == 1) 
							{
								if (((int)Strings.InStr(sCSType, "Daylight") > 0)) 
								{
									f_Specify[U] = oGlass.Questions["Horizontal Specify " + U.ToString()].CurrentFloatValue;
								}
								else if (((int)Strings.InStr(sCSType, "Glass") > 0)) 
								{
									f_Specify[U] = oGlass.Questions["Horizontal Specify " + U.ToString()].CurrentFloatValue + oGlass.StartY - DOTop - f_BarThick[i_Q - 1] / 2;
								}
								else 
								{
									f_Specify[U] = oGlass.Questions["Horizontal Specify " + U.ToString()].CurrentFloatValue + window.StartY - DOTop - f_BarThick[i_Q - 1] / 2;
								}
							}
							else if (i_Q == f_Specify.GetUpperBound(0)) 
							{
								if (((int)Strings.InStr(sCSType, "Daylight") > 0)) 
								{
									f_Specify[U] = oGlass.Questions["Horizontal Specify " + U.ToString()].CurrentFloatValue;
								}
								else if (((int)Strings.InStr(sCSType, "Glass") > 0)) 
								{
									f_Specify[U] = oGlass.Questions["Horizontal Specify " + U.ToString()].CurrentFloatValue + (DOTop + DOBottom) - oGlass.StartY - oGlass.Height - f_BarThick[f_BarThick.GetUpperBound(0)] / 2;
								}
								else 
								{
									f_Specify[U] = oGlass.Questions["Horizontal Specify " + U.ToString()].CurrentFloatValue + (DOTop + DOBottom) - window.StartY - window.Height - f_BarThick[f_BarThick.GetUpperBound(0)] / 2;
								}
							}
							else if (Strings.InStr(sCSType, "Daylight") > 0) 
							{
								f_Specify[U] = oGlass.Questions["Horizontal Specify " + U.ToString()].CurrentFloatValue;
							}
							else 
							{
								f_Specify[U] = oGlass.Questions["Horizontal Specify " + U.ToString()].CurrentFloatValue - (f_BarThick[i_Q - 1] / 2 + f_BarThick[i_Q - 2] / 2);
							}
							// Same minimum check and one-time restore as for the verticals, keyed
							// on question U.
							if (f_Specify[U] < JoineryI.MinDLODistance) 
							{
								if (JoineryI.CustomSpecifyAllowZeroDLO) 
								{
									b_AssumeTrueChanges = !(f_Specify[U] == 0);
								}
								else 
								{
									b_AssumeTrueChanges = true;
								}
								if (b_AssumeTrueChanges && !(oPrevChangedQ == null)  &&  oPrevChangedQ.BackendName == "Horizontal Specify " + U.ToString() && oGlass.Questions["Horizontal Specify " + U.ToString()].CurrentFloatValue != oPrevChangedQ.CurrentFloatValue) 
								{
									oGlass.Questions["Horizontal Specify " + U.ToString()].CurrentFloatValue = oPrevChangedQ.CurrentFloatValue;
									i_Q--;
									// repeat loop
								}
							}
						}

						f_TotalSpecified = 0;
						i_NoChanged = 0;
						
						// The total is an order-free sum, so this loop indexes flags and values
						// directly without U.
						for (i_Q = 1; i_Q <= b_Hchg.GetUpperBound(0); i_Q++) 
						{
							if (b_Hchg[i_Q]) 
							{
								f_TotalSpecified = f_TotalSpecified + f_Specify[i_Q];
								
                                if (JoineryI.DivisionType == DivisionType.Equal_CenterLines & Strings.InStr(sCSType, "Daylight") > 0) 
								{
									if (i_Q == 1 | i_Q == b_Hchg.GetUpperBound(0)) 
									{
										f_TotalSpecified = f_TotalSpecified + f_BarThick[i_Q == 1 ? 0 : f_BarThick.GetUpperBound(0)] / 2;
									}
									else 
									{
										f_TotalSpecified = f_TotalSpecified + f_BarThick[i_Q - 1];
									}
								}
								else if (JoineryI.DivisionType == DivisionType.Equal_Daylights) 
								{
									// extra amounts because given Specify's are measured
									// from the glass (not the perimeter bar)
								}
								i_NoChanged = i_NoChanged + 1;
							}
						}
						
						// The horizontal room is DOBottom minus the tallest horizontal bar and the
						// flagged total.
						f_SpaceLeft = DOBottom - f_MaxBarThickness - f_TotalSpecified;

						// Same restart as the vertical pass, with the horizontal flags cleared
						// before the nested call.
						if ((i_NoChanged > 1 & i_NoChanged == i_NoChoices) | (f_SpaceLeft <= 0 & DOBottom > 0)) 
						{
							//	If first at bottom is > 1 and the same as the Specify (there's one
							//	for each bar) then ALL the answers have been changed on the first 
							//	pass (before sorting)

							b_Hchg = new bool[iNumBars + 1];
							for (i_Q = 0; i_Q < b_Hchg.GetUpperBound(0); i_Q++) 
							{
								oGlass.Questions["Horizontal Changed " + (i_Q + 1).ToString()].CurrentStringValue = "False";
							}
							
							if (RecallValidateSpecifyOptions) 
							{
								if (oChangedQ != null & oPrevChangedQ != null) 
								{
									ValidateSpecifyOptions(oGlass , null , null);
								}
							}
							else 
							{
								RecallValidateSpecifyOptions = true;
								ValidateSpecifyOptions(oGlass, oChangedQ, oPrevChangedQ);
							}
							RecallValidateSpecifyOptions = false;
							
							return;
						}

						i_NoChanged = i_NoChoices - i_NoChanged;
						/// got to revalidate number of bars to be spread out
						
						if (i_NoChanged > 0) 
						{
							f_ChgValAmnt = f_SpaceLeft / i_NoChanged;
							// The spread uses the same U mapping as the read loop, so each share
							// lands on the matching question.
							for (i_Q = 1; i_Q <= b_Hchg.GetUpperBound(0); i_Q++) 
							{
								if (((int)Strings.InStr(sCSDir, "Bottom to Top") > 0)) 
								{
									U = i_Q;
								}
								else 
								{
									U = b_Hchg.GetUpperBound(0) + 1 - i_Q;
								}
								
								/// assign cascaded number for equal amounts
								if (!(b_Hchg[U]) && f_Specify.GetUpperBound(0) >= U) 
								{
									f_Specify[U] = f_ChgValAmnt;
								}
								
								/// Give each answer the rest
								if (((int)Strings.InStr(sCSType, "Daylight") > 0)) 
								{
									// If we are holding daylights...
									// must account for the central
									// bar thicknesses
									if (JoineryI.DivisionType == DivisionType.Equal_CenterLines & !(b_Hchg[U])) 
									{
										if (i_Q == 1) 
										{
											f_Specify[U] -= f_BarThick[0] / 2;
										}
										else if (i_Q == b_Hchg.GetUpperBound(0)) 
										{
											f_Specify[U] -= f_BarThick[f_BarThick.GetUpperBound(0)] / 2;
										}
										else 
										{
											// Interior unflagged horizontal daylight spans lose
											// half of each bounding bar, where the vertical pass
											// takes off one full bar.
											f_Specify[U] -= f_BarThick[i_Q - 1] / 2 + f_BarThick[i_Q - 2] / 2;
										}
									}
								}
								else if (((int)Strings.InStr(sCSType, "Glass") > 0)) 
								{
									if (i_Q == 1) 
									{
										f_Specify[U] = f_Specify[U] - oGlass.StartY + DOTop + f_BarThick[i_Q - 1] / 2;
									}
									else if (i_Q == b_Hchg.GetUpperBound(0)) 
									{
										f_Specify[U] = f_Specify[U] - (DOTop + DOBottom) + oGlass.StartY + oGlass.Height + f_BarThick[f_BarThick.GetUpperBound(0)] / 2;
									}
									else 
									{
										f_Specify[U] = f_Specify[U] + (f_BarThick[i_Q - 1] / 2 + f_BarThick[i_Q - 2] / 2);
									}
								}
								else if (JoineryI.DivisionType == DivisionType.Equal_Daylights) 
								{
									if (i_Q == 1) 
									{
										f_Specify[U] = f_Specify[U] - window.StartY + DOTop + f_BarThick[i_Q - 1] / 2;
									}
									else if (i_Q == b_Hchg.GetUpperBound(0)) 
									{
										f_Specify[U] = f_Specify[U] - (DOTop + DOBottom) + window.StartY + window.Height + f_BarThick[f_BarThick.GetUpperBound(0)] / 2;
									}
									else 
									{
										f_Specify[U] = f_Specify[U] + (f_BarThick[i_Q - 1] / 2 + f_BarThick[i_Q - 2] / 2);
									}
								}
								else if (i_Q == 1) 
								{
									f_Specify[U] = f_Specify[U] - window.StartY + DOTop;
								}
								else if (i_Q == b_Hchg.GetUpperBound(0)) 
								{
									f_Specify[U] = f_Specify[U] - (DOTop + DOBottom) + window.StartY + window.Height;
								}
							}
							// The answers are written back in question order 1 through the upper
							// bound, regardless of direction.
							for (i_Q = 1; i_Q <= f_Specify.GetUpperBound(0); i_Q++) 
							{
								oGlass.Questions["Horizontal Specify " + i_Q.ToString()].CurrentFloatValue = f_Specify[i_Q];
							}
						}
					}
					break;
				// For the baseline type, each answer is a cumulative coordinate rather than a gap.
				// The type text contains "Glass", so the glass-origin formulas are always the ones
				// used in this case.
				case "CL Coordinates from OS Glass (Baseline)":
					// CL Co from osglass
					
					/// Method:
					/// cascade across baseline placing Specifys
					/// predetermine baseline
					
					//Vert
					
					i_NoChoices = iNumSpans - 1;
					// There are one fewer coordinates than spans, so f_Specify holds iNumSpans - 1
					// gaps.
					f_Specify = new float[i_NoChoices + 1];
                    f_BarThick = PopulateBarThicknesses(oGlass, ref JoineryI, "Vertical" , iNumSpans - 2, f_BarThickness, ref f_MaxBarThickness);
					for (i_Q = 1; i_Q <= f_Specify.GetUpperBound(0); i_Q++) 
					{
						if (i_Q == 1) 
						{
							if (((int)Strings.InStr(sCSType, "Glass") > 0)) 
							{
								f_Specify[i_Q] = oGlass.Questions["Vertical Specify " + i_Q.ToString()].CurrentFloatValue + oGlass.StartX - DOLeft - f_BarThick[i_Q - 1] / 2;
							}
							else 
							{
								f_Specify[i_Q] = oGlass.Questions["Vertical Specify " + i_Q.ToString()].CurrentFloatValue + window.StartX - DOLeft - f_BarThick[i_Q - 1] / 2;
							}
						}
						else 
						{
							// The gap is this coordinate minus the previous one, minus half of
							// each bounding bar. For example, coordinates 10 and 22 with bars 1
							// thick give 11.
							f_Specify[i_Q] = oGlass.Questions["Vertical Specify " + i_Q.ToString()].CurrentFloatValue - oGlass.Questions["Vertical Specify " + (i_Q - 1).ToString()].CurrentFloatValue - (f_BarThick[i_Q - 1] / 2 + f_BarThick[i_Q - 2] / 2);
						}
						
						// In this case the computed gaps are used only for this minimum check and
						// the possible restore of the previous answer.
						if (f_Specify[i_Q] < JoineryI.MinDLODistance) 
						{
							if (JoineryI.CustomSpecifyAllowZeroDLO) 
							{
								b_AssumeTrueChanges = !(f_Specify[i_Q] == 0);
							}
							else 
							{
								b_AssumeTrueChanges = true;
							}
							if (b_AssumeTrueChanges && !(oPrevChangedQ == null)  &&  oPrevChangedQ.BackendName == "Vertical Specify " + i_Q.ToString() && oGlass.Questions["Vertical Specify " + i_Q.ToString()].CurrentFloatValue != oPrevChangedQ.CurrentFloatValue) 
							{
								oGlass.Questions["Vertical Specify " + i_Q.ToString()].CurrentFloatValue = oPrevChangedQ.CurrentFloatValue;
								// reinstate old selection
								i_Q--;
								// repeat loop
							}
						}
					}
					
					// 'if none changed, automatically evenly divide
					b_AssumeTrueChanges = true;
					// Even cascading happens only when no vertical flag is set. Otherwise the
					// entered coordinates stay as they are.
					for (i_Q = 1; i_Q <= b_Vchg.GetUpperBound(0); i_Q++) 
					{
						if (b_Vchg[i_Q]) 
						{
							b_AssumeTrueChanges = false;
							break;
						}
					}
					
					if (b_AssumeTrueChanges) 
					{
                        f_BarThick = PopulateBarThicknesses(oGlass, ref JoineryI, "Vertical", iNumSpans - 2, f_BarThickness, ref f_MaxBarThickness);

                        if (JoineryI.WideHighReference == WideHighReference.Daylight_Opening)
                        {
                            // The even share divides the room by the span count. For example,
                            // DORight 40, maximum bar 1 and Number Wide 3 under a Daylight_Opening
                            // reference give 13, or 9.75 under the other reference.
                            f_ChgValAmnt = (DORight - f_MaxBarThickness) / oGlass.Questions["Number Wide"].CurrentFloatValue;
                        }
                        else
                        {
                            f_ChgValAmnt = (DORight - f_MaxBarThickness) / (oGlass.Questions["Number Wide"].CurrentFloatValue + 1);
                        }
	        
						// The first coordinate is one share shifted from DOLeft into glass-origin
						// terms. Each later coordinate adds one share to the previous one.
						oGlass.Questions["Vertical Specify 1"].CurrentFloatValue = f_ChgValAmnt - oGlass.StartX + DOLeft;
						for (i_Q = 2; i_Q <= b_Vchg.GetUpperBound(0); i_Q++) 
						{
							/// assign cascaded number for equal amounts
							if (i_Q == b_Vchg.GetUpperBound(0)) 
							{
								// The answer at b_Vchg's upper bound (iNumSpans) also gets the end
								// offset, StartX + Width - (DOLeft + DORight). It is one position
								// beyond the iNumSpans - 1 coordinates read above.
								oGlass.Questions["Vertical Specify " + i_Q.ToString()].CurrentFloatValue = oGlass.Questions["Vertical Specify " + (i_Q - 1).ToString()].CurrentFloatValue + f_ChgValAmnt - (DOLeft + DORight) + oGlass.StartX + oGlass.Width;
							}
							else 
							{
								oGlass.Questions["Vertical Specify " + i_Q.ToString()].CurrentFloatValue = oGlass.Questions["Vertical Specify " + (i_Q - 1).ToString()].CurrentFloatValue + f_ChgValAmnt;
							}
						}
					}
					
					//Horz
					
					i_NoChoices = iNumBars - 1;
					f_Specify = new float[i_NoChoices + 1];
                    // The horizontal baseline pass mirrors the vertical one, using StartY, Height,
                    // DOTop, DOBottom and Number High.
                    f_BarThick = PopulateBarThicknesses(oGlass, ref JoineryI, "Horizontal", iNumBars - 2, f_BarThickness, ref f_MaxBarThickness);
					for (i_Q = 1; i_Q <= f_Specify.GetUpperBound(0); i_Q++) 
					{
						if (i_Q == 1) 
						{
							if (((int)Strings.InStr(sCSType, "Glass") > 0)) 
							{
								f_Specify[i_Q] = oGlass.Questions["Horizontal Specify " + i_Q.ToString()].CurrentFloatValue + oGlass.StartY - DOTop - f_BarThick[i_Q - 1] / 2;
							}
							else 
							{
								f_Specify[i_Q] = oGlass.Questions["Horizontal Specify " + i_Q.ToString()].CurrentFloatValue + window.StartY - DOTop - f_BarThick[i_Q - 1] / 2;
							}
						}
						else 
						{
							f_Specify[i_Q] = oGlass.Questions["Horizontal Specify " + i_Q.ToString()].CurrentFloatValue - oGlass.Questions["Horizontal Specify " + (i_Q - 1).ToString()].CurrentFloatValue - (f_BarThick[i_Q - 1] / 2 + f_BarThick[i_Q - 2] / 2);
						}
						
						if (f_Specify[i_Q] < JoineryI.MinDLODistance) 
						{
							if (JoineryI.CustomSpecifyAllowZeroDLO) 
							{
								b_AssumeTrueChanges = !(f_Specify[i_Q] == 0);
							}
							else 
							{
								b_AssumeTrueChanges = true;
							}
							if (b_AssumeTrueChanges && !(oPrevChangedQ == null)  &&  oPrevChangedQ.BackendName == "Horizontal Specify " + i_Q.ToString() && oGlass.Questions["Horizontal Specify " + i_Q.ToString()].CurrentFloatValue != oPrevChangedQ.CurrentFloatValue) 
							{
								oGlass.Questions["Horizontal Specify " + i_Q.ToString()].CurrentFloatValue = oPrevChangedQ.CurrentFloatValue;
								i_Q--;
								// repeat loop
							}
						}
					}


					// 'if none changed, automatically evenly divide
					b_AssumeTrueChanges = true;
					for (i_Q = 1; i_Q <= b_Hchg.GetUpperBound(0); i_Q++) 
					{
						if (b_Hchg[i_Q]) 
						{
							b_AssumeTrueChanges = false;
							break;
						}
					}
					
					if (b_AssumeTrueChanges) 
					{
                        f_BarThick = PopulateBarThicknesses(oGlass, ref JoineryI, "Horizontal", iNumBars - 2, f_BarThickness, ref f_MaxBarThickness);
						if (JoineryI.WideHighReference == WideHighReference.Daylight_Opening) 
						{
							f_ChgValAmnt = (DOBottom - f_MaxBarThickness) / oGlass.Questions["Number High"].CurrentFloatValue;
						}
						else 
						{
							f_ChgValAmnt = (DOBottom - f_MaxBarThickness) / (oGlass.Questions["Number High"].CurrentFloatValue + 1);
						}
	        
						// The horizontal cascade starts one share below DOTop in glass-origin
						// terms and adds one share per step. The answer at the upper bound also
						// gets the height-based end offset.
						oGlass.Questions["Horizontal Specify 1"].CurrentFloatValue = f_ChgValAmnt - oGlass.StartY + DOTop;
						for (i_Q = 2; i_Q <= b_Hchg.GetUpperBound(0); i_Q++) 
						{
							/// assign cascaded number for equal amounts
							if (i_Q == b_Hchg.GetUpperBound(0)) 
							{
								oGlass.Questions["Horizontal Specify " + i_Q.ToString()].CurrentFloatValue = oGlass.Questions["Horizontal Specify " + (i_Q - 1).ToString()].CurrentFloatValue + f_ChgValAmnt - (DOTop + DOBottom) + oGlass.StartY + oGlass.Height;
							}
							else 
							{
								oGlass.Questions["Horizontal Specify " + i_Q.ToString()].CurrentFloatValue = oGlass.Questions["Horizontal Specify " + (i_Q - 1).ToString()].CurrentFloatValue + f_ChgValAmnt;
							}
						}
					}
					break;
				// For unit coordinates, the type text has no "Glass", so the window-origin formula
				// is always used for the first gap. When nothing is flagged, the cascade is built
				// from DOLeft or DOTop directly.
				case "CL Coordinates from OS Unit":
					// CL Co from osunit
					
					/// Method:
					/// cascade across baseline placing Specify's if empty + daylights
					/// if at least 1 Specify empty, start cascade at 0 +daylights + 
					/// old specifyies until new Specify is met
					/// predetermine baseline
					
					b_NoneChanged = true;
					// Vertical cascading happens only when no vertical flag is set.
					for (i_Q = 1; i_Q <= b_Vchg.GetUpperBound(0); i_Q++) 
					{
						if (b_Vchg[i_Q]) 
						{
							b_NoneChanged = false;
							break;
						}
					}
					
					i_NoChoices = iNumSpans - 1;
					f_Specify = new float[i_NoChoices + 1];
                    f_BarThick = PopulateBarThicknesses(oGlass, ref JoineryI, "Vertical", iNumSpans - 2, f_BarThickness, ref f_MaxBarThickness);
					/// Verticals
					for (i_Q = 1; i_Q <= f_Specify.GetUpperBound(0); i_Q++) 
					{
						if (i_Q == 1) 
						{
							if (((int)Strings.InStr(sCSType, "Glass") > 0)) 
							{
								f_Specify[i_Q] = oGlass.Questions["Vertical Specify " + i_Q.ToString()].CurrentFloatValue + oGlass.StartX - DOLeft - f_BarThick[i_Q - 1] / 2;
							}
							else 
							{
								f_Specify[i_Q] = oGlass.Questions["Vertical Specify " + i_Q.ToString()].CurrentFloatValue + window.StartX - DOLeft - f_BarThick[i_Q - 1] / 2;
							}
						}
						else 
						{
							f_Specify[i_Q] = oGlass.Questions["Vertical Specify " + i_Q.ToString()].CurrentFloatValue - oGlass.Questions["Vertical Specify " + (i_Q - 1).ToString()].CurrentFloatValue - (f_BarThick[i_Q - 1] / 2 + f_BarThick[i_Q - 2] / 2);
						}
						
						if (f_Specify[i_Q] < JoineryI.MinDLODistance) 
						{
							if (JoineryI.CustomSpecifyAllowZeroDLO) 
							{
								b_AssumeTrueChanges = !(f_Specify[i_Q] == 0);
							}
							else 
							{
								b_AssumeTrueChanges = true;
							}
							if (b_AssumeTrueChanges && !(oPrevChangedQ == null)  &&  oPrevChangedQ.BackendName == "Vertical Specify " + i_Q.ToString() && oGlass.Questions["Vertical Specify " + i_Q.ToString()].CurrentFloatValue != oPrevChangedQ.CurrentFloatValue) 
							{
								oGlass.Questions["Vertical Specify " + i_Q.ToString()].CurrentFloatValue = oPrevChangedQ.CurrentFloatValue;
								// reinstate old selection
								i_Q--;
								// repeat loop
							}
						}
					}

					if (b_NoneChanged) 
					{
						/// assign cascaded number for equal amounts

                        f_BarThick = PopulateBarThicknesses(oGlass, ref JoineryI, "Vertical" , iNumSpans - 2, f_BarThickness, ref f_MaxBarThickness);

                        if (JoineryI.WideHighReference == WideHighReference.Daylight_Opening)
                        {
                            f_ChgValAmnt = (DORight - f_MaxBarThickness) / oGlass.Questions["Number Wide"].CurrentFloatValue;
                        }
                        else
                        {
                            f_ChgValAmnt = (DORight - f_MaxBarThickness) / (oGlass.Questions["Number Wide"].CurrentFloatValue + 1);
                        }
	        
						// Each coordinate sits on a bar centreline: one share plus half a bar from
						// the previous one. For example, DOLeft 2, share 13 and bars 1 give 15.5,
						// then 15.5 + 13 + 1 = 29.5.
						oGlass.Questions["Vertical Specify 1"].CurrentFloatValue = DOLeft + f_ChgValAmnt + f_BarThick[0] / 2;
						// Unlike the baseline case, the cascade stops one short of the upper
						// bound. It writes questions 2 through iNumSpans - 1 and leaves the one at
						// the upper bound as it was.
						for (i_Q = 2; i_Q <= b_Vchg.GetUpperBound(0) - 1; i_Q++) 
						{
							oGlass.Questions["Vertical Specify " + i_Q.ToString()].CurrentFloatValue = oGlass.Questions["Vertical Specify " + (i_Q - 1).ToString()].CurrentFloatValue + f_ChgValAmnt + (f_BarThick[i_Q - 1] / 2 + f_BarThick[i_Q - 2] / 2);
						}
					}
					
					///Horizontal
					i_NoChoices = iNumBars - 1;
					f_Specify = new float[i_NoChoices + 1];
					f_BarThick = PopulateBarThicknesses(oGlass, ref JoineryI, "Horizontal" , iNumBars - 2, f_BarThickness, ref f_MaxBarThickness);
					for (i_Q = 1; i_Q <= f_Specify.GetUpperBound(0); i_Q++) 
					{
						if (i_Q == 1) 
						{
							if (((int)Strings.InStr(sCSType, "Glass") > 0)) 
							{
								f_Specify[i_Q] = oGlass.Questions["Horizontal Specify " + i_Q.ToString()].CurrentFloatValue + oGlass.StartY - DOTop - f_BarThick[i_Q - 1] / 2;
							}
							else 
							{
								f_Specify[i_Q] = oGlass.Questions["Horizontal Specify " + i_Q.ToString()].CurrentFloatValue + window.StartY - DOTop - f_BarThick[i_Q - 1] / 2;
							}
						}
						else 
						{
							f_Specify[i_Q] = oGlass.Questions["Horizontal Specify " + i_Q.ToString()].CurrentFloatValue - oGlass.Questions["Horizontal Specify " + (i_Q - 1).ToString()].CurrentFloatValue - (f_BarThick[i_Q - 1] / 2 + f_BarThick[i_Q - 2] / 2);
						}
						
						if (f_Specify[i_Q] < JoineryI.MinDLODistance) 
						{
							if (JoineryI.CustomSpecifyAllowZeroDLO) 
							{
								b_AssumeTrueChanges = !(f_Specify[i_Q] == 0);
							}
							else 
							{
								b_AssumeTrueChanges = true;
							}
							if (b_AssumeTrueChanges && !(oPrevChangedQ == null)  &&  oPrevChangedQ.BackendName == "Horizontal Specify " + i_Q.ToString() && oGlass.Questions["Horizontal Specify " + i_Q.ToString()].CurrentFloatValue != oPrevChangedQ.CurrentFloatValue) 
							{
								oGlass.Questions["Horizontal Specify " + i_Q.ToString()].CurrentFloatValue = oPrevChangedQ.CurrentFloatValue;
								i_Q--;
								// repeat loop
							}
						}
					}


					// Horizontal cascading happens only when no horizontal flag is set.
					b_AssumeTrueChanges = true;
					for (i_Q = 1; i_Q <= b_Hchg.GetUpperBound(0); i_Q++) 
					{
						if (b_Hchg[i_Q]) 
						{
							b_AssumeTrueChanges = false;
							break;
						}
					}
					if (b_AssumeTrueChanges) 
					{
						/// assign cascaded number for equal amounts
                        f_BarThick = PopulateBarThicknesses(oGlass, ref JoineryI, "Horizontal" , iNumBars - 2, f_BarThickness, ref f_MaxBarThickness);
                        if (JoineryI.WideHighReference == WideHighReference.Daylight_Opening)
                        {
                            f_ChgValAmnt = (DOBottom - f_MaxBarThickness) / oGlass.Questions["Number High"].CurrentFloatValue;
                        }
                        else
                        {
                            f_ChgValAmnt = (DOBottom - f_MaxBarThickness) / (oGlass.Questions["Number High"].CurrentFloatValue + 1);
                        }
	        
						// The horizontal cascade starts at DOTop plus one share and half the first
						// bar. It then stops one short of the upper bound, as the vertical one
						// does.
						oGlass.Questions["Horizontal Specify 1"].CurrentFloatValue = DOTop + f_ChgValAmnt + f_BarThick[0] / 2;
						for (i_Q = 2; i_Q <= b_Hchg.GetUpperBound(0) - 1; i_Q++) 
						{
							oGlass.Questions["Horizontal Specify " + i_Q.ToString()].CurrentFloatValue = oGlass.Questions["Horizontal Specify " + (i_Q - 1).ToString()].CurrentFloatValue + f_ChgValAmnt + (f_BarThick[i_Q - 1] / 2 + f_BarThick[i_Q - 2] / 2);
						}
					}
					break;
			}
			
			// bool.ToString yields "True" or "False", the same strings the reads above compare
			// against. Missing questions are skipped.
			for (i_Q = 1; i_Q <= b_Vchg.GetUpperBound(0); i_Q++) 
			{
				if (oGlass.Questions["Vertical Changed " + i_Q.ToString()] != null) 
				{
					oGlass.Questions["Vertical Changed " + i_Q.ToString()].CurrentStringValue = b_Vchg[i_Q].ToString();
				}
			}
			for (i_Q = 1; i_Q <= b_Hchg.GetUpperBound(0); i_Q++) 
			{
				if (oGlass.Questions["Horizontal Changed " + i_Q.ToString()] != null) 
				{
					oGlass.Questions["Horizontal Changed " + i_Q.ToString()].CurrentStringValue = b_Hchg[i_Q].ToString();
				}
			}
		}
	
	}
	
}
