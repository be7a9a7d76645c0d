/*
 * Validates the Custom Specify spacing questions of one glass and recomputes the spacings that are
 * not fixed, for the vertical, lower vertical and horizontal grille bars. ValidateSpecifyOptions
 * first measures the daylight opening and the bar thicknesses. It then builds 1-based flag arrays
 * from the "Changed" questions, marking the fixed slots, and may preset slots for some ladder
 * styles. Depending on the Custom Specify Type answer, it turns each entered value into a daylight
 * size, flags sizes below the minimum, and either spreads the leftover size over the free slots or
 * lays out evenly spaced coordinates. A reset clears the flags and calls the method again under
 * the RecallValidateSpecifyOptions guard; otherwise it ends by writing the flags back.
 */
using System;
using System.Collections.Generic;
using System.Linq;

using Microsoft.VisualBasic;
using Microsoft.VisualBasic.CompilerServices;

namespace WeltaRia.GrillePattern
{
	public partial class GP5 : clsGrillePattern
	{
		// ------------------------------------------------------------------------------
		// PROCEDURE:      ValidateSpecifyOptions
		// 
		// Description:    Validates the Custom Specify bar spacings of a glass and spreads
		//                 the remaining daylight opening over the bars that were not specified
		// 
		// Parameters:     oGlass is current Glass Object
		//                 oChangedQ is the Question object that changed a particular question
		//                 oPrevChangedQ is the previous Question object that changed a particular question
		// ------------------------------------------------------------------------------
		private void ValidateSpecifyOptions(Glass oGlass, Question oChangedQ = null, Question oPrevChangedQ = null)
		{
			// Results are written straight into oGlass.Questions; nothing is returned. oChangedQ
			// and oPrevChangedQ may both be null, and the recursive reset calls pass neither. When
			// given, their BackendName and their string and float values are compared with each
			// other and with the live questions. The counters below are filled by
			// GetDivisionWideHigh, and every slot array built from them is used from index 1,
			// leaving index 0 empty.
			int my_Vert_quest_count = 0;
			int my_Hor_quest_count = 0;
			int my_Lower_Vert_quest_count = 0;
			int my_Vert_bar_count = 0;
			int my_Hor_bar_count = 0;
			// Half of my_equal_size is taken off the Prairie padding values below. It stays 0 for
			// Equal_CenterLines and for any division type not tested here.
			float my_equal_size = 0;
			float barThickness = 0;
			float NEGDO_StartX = 0;
			float NEGDO_StartY = 0;
			float NEGDO_width = 0;
			float NEGDO_height = 0;
			bool[] Vert_off_arr = null;
			bool[] Hor_off_arr = null;
			bool[] Lower_Vert_off_arr = null;
			bool restore = false;
			// t holds the even share that each free slot receives once the fixed slots have been
			// subtracted.
			float t;
			float[] specifyArr_Vert;
			float[] up_Vertical_arr;
			float[] up_Horizontal_arr;
			float[] Vertical_arr;
			float[] Horizontal_arr;
			float Vertical_Bar_Constraint;
			float Horizontal_Bar_Constraint;
			float Lower_Vertical_Bar_Constraint;
			float Lower_Horizontal_Bar_Constraint;
			// off_arr points at Vert_off_arr or Lower_Vert_off_arr for the pass in progress. A
			// true entry marks a slot whose value is kept as entered and left out of the even
			// share.
			bool[] off_arr;
			int quest_count;
			// my_loop_count is a cursor into the bar list returned by
			// GetActualBarThicknessAndLocation, so consecutive slots take consecutive bars with a
			// positive thickness.
			int my_loop_count;
			int p;
			float val;
			int i;
			float Remaining;
			bool val_change_back;
			bool vert_changed_welded;
			bool hor_changed_welded;
			// origthickness is the thickness of the bar at the current slot and prevArg that of
			// the bar before it. The conversions take half of each off a centerline distance.
			float prevArg = 0;
			float origthickness = 0;
			int arrLoc;
			// Prairie_Craftsmand_Size, spelled differently from JoineryI.Prairie_Craftsman_Size,
			// is the smallest daylight a slot may have before it is flagged.
			// JoineryI.Prairie_Craftsman_Size is a separate value, used for presets and for
			// raising edge slots.
			float Prairie_Craftsmand_Size;
			string arg;
			string arrLoc_type;
			string prev_arg;
			float my_frame_val = 0;
			Question q1 = null;
			// Despite its name, actualBarLocations_Vert also holds the horizontal bar list in the
			// horizontal passes.
			List<BarToThickness> actualBarLocations_Vert;
			int p_start = 0, p_end = 0;
			// Equal_CenterLines measures on bar centerlines, so no bar width is kept here.
			// Equal_Daylights and Prairie keep the application's bar thickness.
			if ( JoineryI.DivisionType == DivisionType.Equal_CenterLines )
			{
				my_equal_size = Convert.ToSingle( 0 );
			}
			else if ( JoineryI.DivisionType == DivisionType.Equal_Daylights )
			{
				my_equal_size = Grilleapp.BarThickness;
			}
			else if ( JoineryI.DivisionType == DivisionType.Prairie )
			{
				my_equal_size = Grilleapp.BarThickness;
			}
			// The default minimum is Grilleapp.MinDistance. Prairie divisions and TopOnly_Prairie
			// ladders use JoineryI.MinPrairieCraftsmanSize instead.
			Prairie_Craftsmand_Size = Grilleapp.MinDistance;
			if ( JoineryI.DivisionType == DivisionType.Prairie | JoineryI.LadderType == LadderType.TopOnly_Prairie )
			{
				Prairie_Craftsmand_Size = JoineryI.MinPrairieCraftsmanSize;
			}
			// Get Daylight Opening Width
			GetDOWidth(oGlass, window, ref NEGDO_StartX, ref NEGDO_width, ref JoineryI);
			// Get Daylight Opening Height
			GetDOHeight(oGlass, window, ref NEGDO_StartY, ref NEGDO_height, ref JoineryI);
			if (Vert_off_arr == null | Hor_off_arr == null | Lower_Vert_off_arr == null)
			{
				Vert_off_arr = new bool[ 1 ];
				Hor_off_arr = new bool[ 1 ];
				Lower_Vert_off_arr = new bool[ 1 ];
			}
			// The call with true fills the question counts, which size the slot and flag arrays.
			// The call with false fills the bar counts, which are passed to the thickness lookups.
			GetDivisionWideHigh(oGlass, ref my_Vert_quest_count, ref my_Hor_quest_count, true, ref my_Lower_Vert_quest_count);
			GetDivisionWideHigh(oGlass, ref my_Vert_bar_count, ref my_Hor_bar_count, false, ref my_Lower_Vert_quest_count);
			// getBarthickness returns one thickness per bar, indexed from 0, which the fallback
			// code reads as bar i - 1 for slot i.
			up_Vertical_arr = getBarthickness(oGlass, "Vertical", my_Vert_bar_count, false);
			up_Horizontal_arr = getBarthickness(oGlass, "Horizontal", my_Hor_bar_count, false);
			// Assigning an array copies only the reference, so Vertical_arr and up_Vertical_arr
			// name one array, as do the two horizontal names. Zeroing Vertical_arr below and
			// reversing Horizontal_arr later therefore change the up_ arrays as well.
			Vertical_arr = up_Vertical_arr;
			Horizontal_arr = up_Horizontal_arr;
			if (JoineryI.DivisionType == DivisionType.Equal_CenterLines)
			{
				{
					// Information.UBound gives the highest index, Length - 1, so these loops visit
					// every element including index 0.
					var forEnd = Information.UBound(Vertical_arr, 1);
					for (i = 0; i <= forEnd; i++)
					{
						Vertical_arr[i] = 0;
					}
				}
				{
					var forEnd = Information.UBound(Horizontal_arr, 1);
					for (i = 0; i <= forEnd; i++)
					{
						Horizontal_arr[i] = 0;
					}
				}
			}
			// Total bar widths
			Vertical_Bar_Constraint = TotalBarWidths(up_Vertical_arr, false, ref JoineryI);
			// Vertical_Bar_Constraint is read only by the OS Unit baseline split. The Lower_
			// totals are replaced by sums from GetActualBarThicknessAndLocation wherever that
			// returns a non-empty list.
			Horizontal_Bar_Constraint = TotalBarWidths(up_Horizontal_arr, false, ref JoineryI);
			Lower_Vertical_Bar_Constraint = TotalBarWidths(Vertical_arr, false, ref JoineryI);
			Lower_Horizontal_Bar_Constraint = TotalBarWidths(Horizontal_arr, false, ref JoineryI);
			Glass theglass_array;
			float actualDOStartX = 0;
			float actualDOWidth = 0;
			float actualDOStartY = 0;
			float actualDOHeight = 0;
			float tempHgt;
			float tempMaxTop;
			float padding;
			bool restoremode;
			bool[] changedQuestions;
			float daylightX;
			// theglass_array is the last glass in the window. Its daylight right edge is used
			// below to measure the gap to the window's right edge.
			theglass_array = window.glass[window.glass.Count - 1];
			GetDOWidth(theglass_array, window, ref actualDOStartX, ref actualDOWidth, ref JoineryI);
			GetDOHeight(theglass_array, window, ref actualDOStartY, ref actualDOHeight, ref JoineryI);
			// tempHgt is the gap from the top of this glass's daylight to the top of the window.
			// With window StartY 0 and Height 60 and a daylight starting at 2 with height 50, it
			// is 60 - 52 = 8.
			tempHgt = window.Height - (NEGDO_StartY - window.StartY + NEGDO_height);
			// tempMaxTop is Prairie_Craftsman_Size less half of my_equal_size less that gap. With
			// a size of 10, my_equal_size 1 and the gap 8, it is 10 - 0.5 - 8 = 1.5. It becomes
			// the top horizontal spacing in the UpperSashPrairie preset.
			tempMaxTop = JoineryI.Prairie_Craftsman_Size - my_equal_size / 2 - tempHgt;
			// padding applies the same rule to the gap between the right edge of the last glass's
			// daylight and the right edge of the window.
			padding = JoineryI.Prairie_Craftsman_Size - my_equal_size / 2 - (window.Width - (actualDOStartX - window.StartX + actualDOWidth));
			// A negative padding is retried with NEGDO_StartX itself as the gap. If that is still
			// negative, tempMaxTop is used.
			if (padding < 0)
			{
				padding = JoineryI.Prairie_Craftsman_Size - my_equal_size / 2 - NEGDO_StartX;
				if (padding < 0)
				{
					padding = tempMaxTop;
				}
			}
			// For UpperSashPrairie measured from the glass, daylightX takes off a second half of
			// my_equal_size. daylightX is read only as the second horizontal slot of the
			// UpperSashPrairie preset.
			if (JoineryI.LadderType == LadderType.UpperSashPrairie && JoineryI.DivisionStartPoint == DivisionStartPointEnum.Glass)
			{
				daylightX = padding - my_equal_size / 2;
			}
			else
			{
				daylightX = padding;
			}
			// The block runs only when the specify type or direction question changed and its
			// previous state is known. It mirrors the horizontal Changed flags end to end before
			// SetSpecifyValues is called.
			if (oChangedQ != null && (Operators.CompareString(oChangedQ.BackendName, "Custom Specify Type", false) == 0 || Operators.CompareString(oChangedQ.BackendName, "Custom Specify Direction", false) == 0) && !(oPrevChangedQ is null))
			{
				restoremode = false;
				// Operators.CompareString with false compares binary, so these answer texts must
				// match exactly, case included. The first two tests catch a switch between the two
				// daylight type answers in either direction.
				if (Operators.CompareString(oChangedQ.CurrentStringValue, "Daylight Opening (Left to Right, Top to Bottom)", false) == 0 && Operators.CompareString(oPrevChangedQ.CurrentStringValue, "Daylight Opening", false) == 0)
				{
					restoremode = true;
				}
				else if (Operators.CompareString(oChangedQ.CurrentStringValue, "Daylight Opening", false) == 0 && Operators.CompareString(oPrevChangedQ.CurrentStringValue, "Daylight Opening (Left to Right, Top to Bottom)", false) == 0)
				{
					restoremode = true;
				}
				else if (Operators.CompareString(oChangedQ.BackendName, "Custom Specify Direction", false) == 0 && ((Strings.InStr(oChangedQ.CurrentStringValue, "Top to Bottom", CompareMethod.Binary) > 0 && Strings.InStr(oPrevChangedQ.CurrentStringValue, "Bottom to Top", CompareMethod.Binary) > 0) || (Strings.InStr(oPrevChangedQ.CurrentStringValue, "Top to Bottom", CompareMethod.Binary) > 0 && Strings.InStr(oChangedQ.CurrentStringValue, "Bottom to Top", CompareMethod.Binary) > 0)))
				{
					restoremode = true;
				}
				if (restoremode)
				{
					// The two CL coordinate types have one fewer horizontal slot, matching arrLoc
					// = my_Hor_quest_count - 1 in their cases below, so this array ends one index
					// lower.
					if (Operators.CompareString(oGlass.Questions["Custom Specify Type"].CurrentStringValue, "CL Coordinates from OS Glass (Baseline)", false) == 0 || Operators.CompareString(oGlass.Questions["Custom Specify Type"].CurrentStringValue, "CL Coordinates from OS Unit", false) == 0)
					{
						changedQuestions = new bool[my_Hor_quest_count - 1 + 1];
					}
					else
					{
						changedQuestions = new bool[my_Hor_quest_count + 1];
					}
					{
						// Flags are copied out first so that the mirrored write below reads the
						// old values, not ones it has just overwritten. A missing question leaves
						// its slot false.
						var forEnd = Information.UBound(changedQuestions, 1);
						for (i = 1; i <= forEnd; i++)
						{
							if (!(oGlass.Questions["Horizontal Changed " + Conversions.ToString(i)] is null))
							{
								if (Operators.CompareString(oGlass.Questions["Horizontal Changed " + Conversions.ToString(i)].CurrentStringValue, "True", false) == 0)
								{
									changedQuestions[i] = true;
								}
								else
								{
									changedQuestions[i] = false;
								}
							}
						}
					}
					{
						// Question i takes the flag of slot UBound - (i - 1). With UBound 3,
						// question 1 gets slot 3, question 2 keeps slot 2 and question 3 gets slot
						// 1. bool.ToString writes "True" or "False", and "True" is what the exact
						// compares accept.
						var forEnd = Information.UBound(changedQuestions, 1);
						for (i = 1; i <= forEnd; i++)
						{
							if (!(oGlass.Questions["Horizontal Changed " + Conversions.ToString(i)] is null))
							{
								oGlass.Questions["Horizontal Changed " + Conversions.ToString(i)].CurrentStringValue = changedQuestions[Information.UBound(changedQuestions, 1) - (i - 1)].ToString();
							}
						}
					}
					SetSpecifyValues(oGlass);
				}
			}
			// The same restore rule is evaluated once per bar group. A group's Changed flags are
			// all cleared when the division type lacks "Specify" and AlwaysUseCustomSpecify is
			// off. Under Specify, they are cleared when the group's count question changes or when
			// the crossing bar question turns to or from None.
			restore = false;
			// Strings.InStr returns 0 when the text is absent, so a result of 0 or less means the
			// division answer has no "Specify" in it.
			if (Strings.InStr(oGlass.Questions["Grille Division Type"].CurrentStringValue, "Specify", CompareMethod.Binary) <= 0)
			{
				if (!JoineryI.AlwaysUseCustomSpecify)
				{
					restore = true;
				}
			}
			else if (oChangedQ != null)
			{
				if (Operators.CompareString(oChangedQ.BackendName, "Number Wide", false) == 0)
				{
					restore = true;
				}
				else if (Operators.CompareString(oChangedQ.BackendName, "Horizontal Bars", false) == 0 && (Operators.CompareString(oChangedQ.CurrentStringValue, "None", false) == 0 || Operators.CompareString(oPrevChangedQ.CurrentStringValue, "None", false) == 0))
				{
					restore = true;
				}
			}
			// Vert_off_arr has my_Vert_quest_count + 1 entries so that slots 1 to
			// my_Vert_quest_count can be used directly.
			Vert_off_arr = new bool[my_Vert_quest_count + 1];
			if (restore)
			{
				// set vert bars to specify
				for (quest_count = 1; !(oGlass.Questions["Vertical Changed " + Conversions.ToString(quest_count)] is null); quest_count++)
				{
					oGlass.Questions["Vertical Changed " + Conversions.ToString(quest_count)].CurrentStringValue = "False";
				}
			}
			else
			{
				// clear the changed flag of hidden bars
				for (quest_count = 1; !(oGlass.Questions["Vertical Changed " + Conversions.ToString(quest_count)] is null); quest_count++)
				{
					// Without a restore, only bars whose Specify question is not Visible lose
					// their flag. A hidden bar therefore cannot stay fixed through the load below.
					if (!(oGlass.Questions["Vertical Specify " + Conversions.ToString(quest_count)] is null) && !oGlass.Questions["Vertical Specify " + Conversions.ToString(quest_count)].Visible)
					{
						oGlass.Questions["Vertical Changed " + Conversions.ToString(quest_count)].CurrentStringValue = "False";
					}
				}
			}
			{
				// Only slots 1 to my_Vert_quest_count are loaded. A missing Changed question
				// leaves its slot false, and any text other than exactly "True" counts as not
				// fixed.
				var forEnd = Information.UBound(Vert_off_arr, 1);
				for (quest_count = 1; quest_count <= forEnd; quest_count++)
				{
					if (!(oGlass.Questions["Vertical Changed " + Conversions.ToString(quest_count)] is null))
					{
						if (Operators.CompareString(oGlass.Questions["Vertical Changed " + Conversions.ToString(quest_count)].CurrentStringValue, "True", false) == 0)
						{
							Vert_off_arr[quest_count] = true;
						}
						else
						{
							Vert_off_arr[quest_count] = false;
						}
					}
				}
			}
			restore = false;
			if (Strings.InStr(oGlass.Questions["Grille Division Type"].CurrentStringValue, "Specify", CompareMethod.Binary) <= 0)
			{
				if (!JoineryI.AlwaysUseCustomSpecify)
				{
					restore = true;
				}
			}
			else if (oChangedQ != null)
			{
				if (Operators.CompareString(oChangedQ.BackendName, "Lower Number Wide", false) == 0)
				{
					restore = true;
				}
				else if (Operators.CompareString(oChangedQ.BackendName, "Horizontal Bars", false) == 0 && (Operators.CompareString(oChangedQ.CurrentStringValue, "None", false) == 0 || Operators.CompareString(oPrevChangedQ.CurrentStringValue, "None", false) == 0))
				{
					restore = true;
				}
			}
			// The lower vertical group gets the same restore on "Lower Number Wide" or a None
			// change of "Horizontal Bars". It has no pass that clears hidden bars.
			Lower_Vert_off_arr = new bool[my_Lower_Vert_quest_count + 1];
			if (restore)
			{
				// set lower vert bars to specify
				for (quest_count = 1; !(oGlass.Questions["Lower Vertical Changed " + Conversions.ToString(quest_count)] is null); quest_count++)
				{
					oGlass.Questions["Lower Vertical Changed " + Conversions.ToString(quest_count)].CurrentStringValue = "False";
				}
			}
			{
				var forEnd = Information.UBound(Lower_Vert_off_arr, 1);
				for (quest_count = 1; quest_count <= forEnd; quest_count++)
				{
					if (!(oGlass.Questions["Lower Vertical Changed " + Conversions.ToString(quest_count)] is null))
					{
						if (Operators.CompareString(oGlass.Questions["Lower Vertical Changed " + Conversions.ToString(quest_count)].CurrentStringValue, "True", false) == 0)
						{
							Lower_Vert_off_arr[quest_count] = true;
						}
						else
						{
							Lower_Vert_off_arr[quest_count] = false;
						}
					}
				}
			}
			// The horizontal group restores on "Number High" or when "Vertical Bars" turns to or
			// from None. As for the vertical groups, the previous question is read unless the new
			// value is None.
			restore = false;
			if (Strings.InStr(oGlass.Questions["Grille Division Type"].CurrentStringValue, "Specify", CompareMethod.Binary) <= 0)
			{
				if (!JoineryI.AlwaysUseCustomSpecify)
				{
					restore = true;
				}
			}
			else if (oChangedQ != null)
			{
				if (Operators.CompareString(oChangedQ.BackendName, "Number High", false) == 0)
				{
					restore = true;
				}
				else if (Operators.CompareString(oChangedQ.BackendName, "Vertical Bars", false) == 0 && (Operators.CompareString(oChangedQ.CurrentStringValue, "None", false) == 0 || Operators.CompareString(oPrevChangedQ.CurrentStringValue, "None", false) == 0))
				{
					restore = true;
				}
			}
			Hor_off_arr = new bool[my_Hor_quest_count + 1];
			if (restore)
			{
				// set horizontal bars to specify
				for (quest_count = 1; !(oGlass.Questions["Horizontal Changed " + Conversions.ToString(quest_count)] is null); quest_count++)
				{
					oGlass.Questions["Horizontal Changed " + Conversions.ToString(quest_count)].CurrentStringValue = "False";
				}
			}
			else
			{
				// clear the changed flag of hidden bars
				for (quest_count = 1; !(oGlass.Questions["Horizontal Changed " + Conversions.ToString(quest_count)] is null); quest_count++)
				{
					if (!(oGlass.Questions["Horizontal Specify " + Conversions.ToString(quest_count)] is null) && !oGlass.Questions["Horizontal Specify " + Conversions.ToString(quest_count)].Visible)
					{
						oGlass.Questions["Horizontal Changed " + Conversions.ToString(quest_count)].CurrentStringValue = "False";
					}
				}
			}
			{
				// As with the vertical flags, a missing Changed question leaves its slot false.
				var forEnd = Information.UBound(Hor_off_arr, 1);
				for (quest_count = 1; quest_count <= forEnd; quest_count++)
				{
					if (!(oGlass.Questions["Horizontal Changed " + Conversions.ToString(quest_count)] is null))
					{
						if (Operators.CompareString(oGlass.Questions["Horizontal Changed " + Conversions.ToString(quest_count)].CurrentStringValue, "True", false) == 0)
						{
							Hor_off_arr[quest_count] = true;
						}
						else
						{
							Hor_off_arr[quest_count] = false;
						}
					}
				}
			}
			// When the edited question matches a Specify question by name, it is marked fixed even
			// if a restore just cleared its flag. Its new value is thus kept and the free slots
			// are fitted around it.
			if (oChangedQ != null)
			{
				// "Lower Vertical" is tested first because "Lower Vertical Specify n" also
				// contains "Vertical". Names such as "Vertical Bars" contain the word but match no
				// Specify question, so their probe stops at the first missing question without a
				// change.
				if (Strings.InStr(oChangedQ.BackendName, "Lower Vertical", CompareMethod.Binary) > 0)
				{
					quest_count = 1;
					while (!(oGlass.Questions["Lower Vertical Specify " + Conversions.ToString(quest_count)] is null))
					{
						if (Operators.CompareString("Lower Vertical Specify " + Conversions.ToString(quest_count), oChangedQ.BackendName, false) == 0)
						{
							Lower_Vert_off_arr[quest_count] = true;
							break;
						}
						quest_count++;
					}
				}
				else if (Strings.InStr(oChangedQ.BackendName, "Vertical", CompareMethod.Binary) > 0)
				{
					quest_count = 1;
					while (!(oGlass.Questions["Vertical Specify " + Conversions.ToString(quest_count)] is null))
					{
						if (Operators.CompareString("Vertical Specify " + Conversions.ToString(quest_count), oChangedQ.BackendName, false) == 0)
						{
							Vert_off_arr[quest_count] = true;
							break;
						}
						quest_count++;
					}
				}
				// The horizontal test is not an else, so it runs after either vertical test. A
				// name with "Horizontal" in it is still matched only against the horizontal
				// Specify questions.
				if (Strings.InStr(oChangedQ.BackendName, "Horizontal", CompareMethod.Binary) > 0)
				{
					quest_count = 1;
					while (!(oGlass.Questions["Horizontal Specify " + Conversions.ToString(quest_count)] is null))
					{
						if (Operators.CompareString("Horizontal Specify " + Conversions.ToString(quest_count), oChangedQ.BackendName, false) == 0)
						{
							Hor_off_arr[quest_count] = true;
							break;
						}
						quest_count++;
					}
				}
			}
			// The presets below fill spacings for ladder styles and mark those slots fixed. None
			// runs when AlwaysUseCustomSpecify is set, and most require a division type other than
			// exactly "Custom Specify".
			if (!JoineryI.AlwaysUseCustomSpecify)
			{
				// For Empress, the type is reset to Daylight Opening and the direction to Left to
				// Right, Bottom to Top. Vertical slots from the left then get First Bar Spacing at
				// slot 1 and Second Bar Spacing up to "Ladder Count Left".
				if (JoineryI.LadderType == LadderType.Empress & !(Operators.CompareString(oGlass.Questions["Grille Division Type"].CurrentStringValue, "Custom Specify", false) == 0))
				{
					// Reset Custom specify type
					oGlass.Questions["Custom Specify Type"].CurrentAnswer = oGlass.Questions["Custom Specify Type"].Answers["Daylight Opening"];
					oGlass.Questions["Custom Specify Direction"].SetCurrentAnswer("Left to Right, Bottom to Top");
					// Take five slots, "Ladder Count Left" 2 and a "Vertical Bars" answer
					// containing both Left and Right. Slot 1 gets First, slot 2 Second, slot 3 is
					// freed, slot 4 gets Second and slot 5 First. The right ladder reuses the left
					// count.
					for (i = 1; i <= my_Vert_quest_count; i++)
					{
						if (Strings.InStr(oGlass.Questions["Vertical Bars"].CurrentStringValue, "Left", CompareMethod.Binary) > 0 & i == 1)
						{
							oGlass.Questions["Vertical Specify " + Conversions.ToString(i)].CurrentFloatValue = oGlass.Questions["First Bar Spacing"].CurrentFloatValue;
							Vert_off_arr[i] = true;
						}
						else if (Strings.InStr(oGlass.Questions["Vertical Bars"].CurrentStringValue, "Left", CompareMethod.Binary) > 0 & i <= oGlass.Questions["Ladder Count Left"].CurrentFloatValue)
						{
							oGlass.Questions["Vertical Specify " + Conversions.ToString(i)].CurrentFloatValue = oGlass.Questions["Second Bar Spacing"].CurrentFloatValue;
							Vert_off_arr[i] = true;
						}
						else if (i == oGlass.Questions["Ladder Count Left"].CurrentFloatValue + 1)
						{
							// Reaching this branch already required a division type other than
							// Custom Specify, so the slot just past the left ladder is freed.
							if (Operators.CompareString(oGlass.Questions["Grille Division Type"].CurrentStringValue, "Custom Specify", false) != 0)
							{
								Vert_off_arr[i] = false;
							}
						}
						else if (Strings.InStr(oGlass.Questions["Vertical Bars"].CurrentStringValue, "Right", CompareMethod.Binary) > 0 & i == my_Vert_quest_count)
						{
							oGlass.Questions["Vertical Specify " + Conversions.ToString(i)].CurrentFloatValue = oGlass.Questions["First Bar Spacing"].CurrentFloatValue;
							Vert_off_arr[i] = true;
						}
						else if (Strings.InStr(oGlass.Questions["Vertical Bars"].CurrentStringValue, "Right", CompareMethod.Binary) > 0 & i > oGlass.Questions["Ladder Count Left"].CurrentFloatValue + 1 & i <= my_Vert_quest_count)
						{
							oGlass.Questions["Vertical Specify " + Conversions.ToString(i)].CurrentFloatValue = oGlass.Questions["Second Bar Spacing"].CurrentFloatValue;
							Vert_off_arr[i] = true;
						}
						else if (Operators.CompareString(oGlass.Questions["Grille Division Type"].CurrentStringValue, "Custom Specify", false) != 0)
						{
							Vert_off_arr[i] = false;
						}
					}
				}
				else if (JoineryI.LadderType == LadderType.Frank & !(Operators.CompareString(oGlass.Questions["Grille Division Type"].CurrentStringValue, "Custom Specify", false) == 0))
				{
					// Frank presets only the outermost slots on the sides named in "Vertical Bars"
					// to Prairie_Craftsman_Size and marks them fixed. Inner slots keep the flags
					// loaded above.
					for (i = 1; i <= my_Vert_quest_count; i++)
					{
						if (Strings.InStr(oGlass.Questions["Vertical Bars"].CurrentStringValue, "Left", CompareMethod.Binary) > 0 & i == 1)
						{
							oGlass.Questions["Vertical Specify " + Conversions.ToString(i)].CurrentFloatValue = JoineryI.Prairie_Craftsman_Size;
							// The closing loop later rewrites this question from Vert_off_arr as
							// "True". The Frank check further down compares through UCase, so the
							// upper-case spelling is read there too.
							oGlass.Questions["Vertical Changed " + Conversions.ToString(i)].CurrentStringValue = "TRUE";
							Vert_off_arr[i] = true;
						}
						else if (Strings.InStr(oGlass.Questions["Vertical Bars"].CurrentStringValue, "Right", CompareMethod.Binary) > 0 & i == my_Vert_quest_count)
						{
							oGlass.Questions["Vertical Specify " + Conversions.ToString(i)].CurrentFloatValue = JoineryI.Prairie_Craftsman_Size;
							oGlass.Questions["Vertical Changed " + Conversions.ToString(i)].CurrentStringValue = "TRUE";
							Vert_off_arr[i] = true;
						}
					}
				}
				else if (JoineryI.DivisionType == DivisionType.Prairie & ((!(JoineryI.LadderType == LadderType.TopOnly) | !(JoineryI.LadderType == LadderType.NewEngland)) & !(Operators.CompareString(oGlass.Questions["Grille Division Type"].CurrentStringValue, "Custom Specify", false) == 0)))
				{
					// This branch is reached for a Prairie division that is not Custom Specify
					// once Empress and Frank are ruled out, since its ladder clause holds for any
					// single LadderType value. Edge slots get Prairie_Craftsman_Size and every
					// other slot is freed.
					for (i = 1; i <= my_Vert_quest_count; i++)
					{
						if (Strings.InStr(oGlass.Questions["Vertical Bars"].CurrentStringValue, "Left", CompareMethod.Binary) > 0 & i == 1)
						{
							oGlass.Questions["Vertical Specify " + Conversions.ToString(i)].CurrentFloatValue = JoineryI.Prairie_Craftsman_Size;
							// The switch overrides the size just set, so UpperSashPrairie edges
							// take padding: the gap past the last glass's daylight measured
							// against Prairie_Craftsman_Size, less half of my_equal_size.
							switch (JoineryI.LadderType)
							{
								case LadderType.UpperSashPrairie:
									oGlass.Questions["Vertical Specify " + Conversions.ToString(i)].CurrentFloatValue = padding;
									break;
							}
							Vert_off_arr[i] = true;
						}
						else if (Strings.InStr(oGlass.Questions["Vertical Bars"].CurrentStringValue, "Right", CompareMethod.Binary) > 0 & i == my_Vert_quest_count)
						{
							oGlass.Questions["Vertical Specify " + Conversions.ToString(i)].CurrentFloatValue = JoineryI.Prairie_Craftsman_Size;
							switch (JoineryI.LadderType)
							{
								case LadderType.UpperSashPrairie:
									oGlass.Questions["Vertical Specify " + Conversions.ToString(i)].CurrentFloatValue = padding;
									break;
							}
							Vert_off_arr[i] = true;
						}
						else if (Operators.CompareString(oGlass.Questions["Grille Division Type"].CurrentStringValue, "Custom Specify", false) != 0)
						{
							Vert_off_arr[i] = false;
						}
					}
				}
			}
			if (!JoineryI.AlwaysUseCustomSpecify)
			{
				// Empress horizontals mirror the vertical preset, with Bottom for the first side,
				// Top for the last and "Ladder Count Sill" as the count. The direction answer is
				// not reset here.
				if (JoineryI.LadderType == LadderType.Empress & !(Operators.CompareString(oGlass.Questions["Grille Division Type"].CurrentStringValue, "Custom Specify", false) == 0))
				{
					// Reset Custom specify type
					oGlass.Questions["Custom Specify Type"].CurrentAnswer = oGlass.Questions["Custom Specify Type"].Answers["Daylight Opening"];
					for (i = 1; i <= my_Hor_quest_count; i++)
					{
						if (Strings.InStr(oGlass.Questions["Horizontal Bars"].CurrentStringValue, "Bottom", CompareMethod.Binary) > 0 & i == 1)
						{
							oGlass.Questions["Horizontal Specify " + Conversions.ToString(i)].CurrentFloatValue = oGlass.Questions["First Bar Spacing"].CurrentFloatValue;
							Hor_off_arr[i] = true;
						}
						else if (Strings.InStr(oGlass.Questions["Horizontal Bars"].CurrentStringValue, "Bottom", CompareMethod.Binary) > 0 & i <= oGlass.Questions["Ladder Count Sill"].CurrentFloatValue)
						{
							oGlass.Questions["Horizontal Specify " + Conversions.ToString(i)].CurrentFloatValue = oGlass.Questions["Second Bar Spacing"].CurrentFloatValue;
							Hor_off_arr[i] = true;
						}
						else if (i == oGlass.Questions["Ladder Count Sill"].CurrentFloatValue + 1)
						{
							if (Operators.CompareString(oGlass.Questions["Grille Division Type"].CurrentStringValue, "Custom Specify", false) != 0)
							{
								Hor_off_arr[i] = false;
							}
						}
						else if (Strings.InStr(oGlass.Questions["Horizontal Bars"].CurrentStringValue, "Top", CompareMethod.Binary) > 0 & i == my_Hor_quest_count)
						{
							oGlass.Questions["Horizontal Specify " + Conversions.ToString(i)].CurrentFloatValue = oGlass.Questions["First Bar Spacing"].CurrentFloatValue;
							Hor_off_arr[i] = true;
						}
						else if (Strings.InStr(oGlass.Questions["Horizontal Bars"].CurrentStringValue, "Top", CompareMethod.Binary) > 0 & i > oGlass.Questions["Ladder Count Sill"].CurrentFloatValue + 1 & i <= my_Hor_quest_count)
						{
							oGlass.Questions["Horizontal Specify " + Conversions.ToString(i)].CurrentFloatValue = oGlass.Questions["Second Bar Spacing"].CurrentFloatValue;
							Hor_off_arr[i] = true;
						}
						else if (Operators.CompareString(oGlass.Questions["Grille Division Type"].CurrentStringValue, "Custom Specify", false) != 0)
						{
							Hor_off_arr[i] = false;
						}
					}
				}
				else if (JoineryI.DivisionType == DivisionType.Prairie & (JoineryI.LadderType == LadderType.TopOnly | JoineryI.LadderType == LadderType.NewEngland) & !(Operators.CompareString(oGlass.Questions["Grille Division Type"].CurrentStringValue, "Custom Specify", false) == 0))
				{
					// Reset Custom specify type
					oGlass.Questions["Custom Specify Type"].CurrentAnswer = oGlass.Questions["Custom Specify Type"].Answers["Daylight Opening"];
					// For a Prairie TopOnly or NewEngland ladder, only horizontal slot 1 is
					// preset, from "Grille Bar Spacing" and the bar thickness by the
					// Prairie_Craftsman_StartEndPoint rule. All other slots are freed.
					for (i = 1; i <= my_Hor_quest_count; i++)
					{
						if (i == 1)
						{
							// Each case turns a spacing measured down from a top reference into
							// the slot value. For DaylightOpening_CenterOfBar, with daylight
							// height 40, spacing 5 and bar 1, it is 40 - 5 - 0.5 = 34.5. The two
							// cases that take off the whole bar give 34. An unmatched rule leaves
							// the value but still fixes the slot.
							switch (JoineryI.Prairie_Craftsman_StartEndPoint)
							{
								case Prairie_Craftsman_StartEndPoints.DaylightOpening_DaylightOpening:
									// DayLight
									oGlass.Questions["Horizontal Specify " + Conversions.ToString(i)].CurrentFloatValue = NEGDO_height - oGlass.Questions["Grille Bar Spacing"].CurrentFloatValue - up_Horizontal_arr[i - 1];
									break;
								case Prairie_Craftsman_StartEndPoints.OutsideUnit_CenterOfBar:
									// top bars
									val = window.StartY + window.Height - oGlass.Questions["Grille Bar Spacing"].CurrentFloatValue - up_Horizontal_arr[i - 1] / 2;
									if (val > oGlass.DOStartY & val < oGlass.DOStartY + oGlass.DOHeight)
									{
										oGlass.Questions["Horizontal Specify " + Conversions.ToString(i)].CurrentFloatValue = window.StartY + window.Height - oGlass.Questions["Grille Bar Spacing"].CurrentFloatValue - NEGDO_StartY - up_Horizontal_arr[i - 1] / 2;
									}
									else
									{
										// Otherwise the spacing is measured down from the top of
										// the glass daylight, using oGlass.DOHeight.
										oGlass.Questions["Horizontal Specify " + Conversions.ToString(i)].CurrentFloatValue = oGlass.DOHeight - oGlass.Questions["Grille Bar Spacing"].CurrentFloatValue - up_Horizontal_arr[i - 1] / 2;
									}
									break;
								case Prairie_Craftsman_StartEndPoints.DaylightOpening_CenterOfBar:
									// top bars
									oGlass.Questions["Horizontal Specify " + Conversions.ToString(i)].CurrentFloatValue = NEGDO_height - oGlass.Questions["Grille Bar Spacing"].CurrentFloatValue - up_Horizontal_arr[i - 1] / 2;
									break;
								case Prairie_Craftsman_StartEndPoints.ActualGlass_CenterOfBar:
									// top bars
									oGlass.Questions["Horizontal Specify " + Conversions.ToString(i)].CurrentFloatValue = oGlass.Height - oGlass.Questions["Grille Bar Spacing"].CurrentFloatValue - up_Horizontal_arr[i - 1] / 2 - (NEGDO_StartY - oGlass.StartY);
									break;
								case Prairie_Craftsman_StartEndPoints.DaylightOpening_TopOfBar:
									// top bars
									oGlass.Questions["Horizontal Specify " + Conversions.ToString(i)].CurrentFloatValue = NEGDO_height - oGlass.Questions["Grille Bar Spacing"].CurrentFloatValue - up_Horizontal_arr[i - 1];
									break;
							}
							Hor_off_arr[i] = true;
						}
						else
						{
							// let upper sash bars adapt
							Hor_off_arr[i] = false;
						}
					}
				}
				else if (JoineryI.LadderType == LadderType.Frank & !(Operators.CompareString(oGlass.Questions["Grille Division Type"].CurrentStringValue, "Custom Specify", false) == 0))
				{
					// Reset Custom specify type
					oGlass.Questions["Custom Specify Type"].CurrentAnswer = oGlass.Questions["Custom Specify Type"].Answers["Daylight Opening"];
					// The Frank horizontal preset fixes the bottom first slot and the top last
					// slot at Prairie_Craftsman_Size. Other slots keep their loaded flags.
					for (i = 1; i <= my_Hor_quest_count; i++)
					{
						if (Strings.InStr(oGlass.Questions["Horizontal Bars"].CurrentStringValue, "Bottom", CompareMethod.Binary) > 0 & i == 1)
						{
							oGlass.Questions["Horizontal Specify " + Conversions.ToString(i)].CurrentFloatValue = JoineryI.Prairie_Craftsman_Size;
							oGlass.Questions["Horizontal Changed " + Conversions.ToString(i)].CurrentStringValue = "TRUE";
							Hor_off_arr[i] = true;
						}
						else if (Strings.InStr(oGlass.Questions["Horizontal Bars"].CurrentStringValue, "Top", CompareMethod.Binary) > 0 & i == my_Hor_quest_count)
						{
							oGlass.Questions["Horizontal Specify " + Conversions.ToString(i)].CurrentFloatValue = JoineryI.Prairie_Craftsman_Size;
							oGlass.Questions["Horizontal Changed " + Conversions.ToString(i)].CurrentStringValue = "TRUE";
							Hor_off_arr[i] = true;
						}
					}
				}
				else if (JoineryI.DivisionType == DivisionType.Prairie & !(Operators.CompareString(oGlass.Questions["Grille Division Type"].CurrentStringValue, "Custom Specify", false) == 0) | JoineryI.LadderType == LadderType.UpperSashPrairie | JoineryI.LadderType == LadderType.TopOnly_Prairie)
				{
					// Reset Custom specify type
					oGlass.Questions["Custom Specify Type"].CurrentAnswer = oGlass.Questions["Custom Specify Type"].Answers["Daylight Opening"];
					// The test of this branch groups as (Prairie and not Custom Specify) or
					// UpperSashPrairie or TopOnly_Prairie, because & binds tighter than |. Those
					// two ladder types therefore get here even under Custom Specify, once the
					// earlier branches fail.
					if (JoineryI.LadderType == LadderType.UpperSashPrairie)
					{
						for (i = 1; i <= my_Hor_quest_count; i++)
						{
							q1 = oGlass.Questions["Grille Bar Spacing"];
							if (!(q1 is null))
							{
								barThickness = q1.CurrentFloatValue;
							}
							if (i == 1)
							{
								// Slot 1 is derived from "Checkrail Spacing". With window height
								// 60, spacing 20, my_equal_size 1 and NEGDO_StartY 2, it is 60 -
								// 20 - 0.5 - 2 = 37.5.
								oGlass.Questions["Horizontal Specify " + Conversions.ToString(i)].CurrentFloatValue = window.Height - oGlass.Questions["Checkrail Spacing"].CurrentFloatValue - my_equal_size / 2 - NEGDO_StartY;
								Hor_off_arr[i] = true;
							}
							else if (i == 2 & Strings.InStr(oGlass.Questions["Horizontal Bars"].CurrentStringValue, "Bottom", CompareMethod.Binary) > 0)
							{
								// Slot 2 takes daylightX when "Horizontal Bars" contains Bottom,
								// and the last slot takes tempMaxTop when it contains Top. With
								// two slots and both words, slot 2 gets daylightX because that
								// test comes first.
								oGlass.Questions["Horizontal Specify " + Conversions.ToString(i)].CurrentFloatValue = daylightX;
								Hor_off_arr[i] = true;
							}
							else if (i == my_Hor_quest_count & Strings.InStr(oGlass.Questions["Horizontal Bars"].CurrentStringValue, "Top", CompareMethod.Binary) > 0)
							{
								oGlass.Questions["Horizontal Specify " + Conversions.ToString(i)].CurrentFloatValue = tempMaxTop;
								Hor_off_arr[i] = true;
							}
							else if (Operators.CompareString(oGlass.Questions["Grille Division Type"].CurrentStringValue, "Custom Specify", false) != 0)
							{
								Hor_off_arr[i] = false;
							}
						}
					}
					else
					{
						// TopOnly_Prairie, and a Prairie division reaching here, fix only the
						// bottom first and top last slots at Prairie_Craftsman_Size.
						for (i = 1; i <= my_Hor_quest_count; i++)
						{
							if (Strings.InStr(oGlass.Questions["Horizontal Bars"].CurrentStringValue, "Bottom", CompareMethod.Binary) > 0 & i == 1)
							{
								oGlass.Questions["Horizontal Specify " + Conversions.ToString(i)].CurrentFloatValue = JoineryI.Prairie_Craftsman_Size;
								Hor_off_arr[i] = true;
							}
							else if (Strings.InStr(oGlass.Questions["Horizontal Bars"].CurrentStringValue, "Top", CompareMethod.Binary) > 0 & i == my_Hor_quest_count)
							{
								oGlass.Questions["Horizontal Specify " + Conversions.ToString(i)].CurrentFloatValue = JoineryI.Prairie_Craftsman_Size;
								Hor_off_arr[i] = true;
							}
							else if (Operators.CompareString(oGlass.Questions["Grille Division Type"].CurrentStringValue, "Custom Specify", false) != 0)
							{
								Hor_off_arr[i] = false;
							}
						}
					}
				}
			}
			// arg selects the conversion below. prev_arg is the direction text, and from here on
			// only whether it contains "Bottom to Top" matters.
			arg = oGlass.Questions["Custom Specify Type"].CurrentStringValue;
			if (!(oGlass.Questions["Custom Specify Direction"] is null))
			{
				prev_arg = oGlass.Questions["Custom Specify Direction"].CurrentStringValue;
			}
			else
			{
				// Without a direction question, the direction is derived from the type: Top to
				// Bottom for the Top to Bottom daylight type, Bottom to Top otherwise.
				prev_arg = "Left to Right, Bottom to Top";
				if (Operators.CompareString(arg, "Daylight Opening (Left to Right, Top to Bottom)", false) == 0)
				{
					prev_arg = "Left to Right, Top to Bottom";
				}
			}
			// Four type answers share the daylight and continuous logic and two take the baseline
			// coordinate logic. An answer matching none leaves every Specify value unchanged
			// before the flags are written back.
			switch (arg)
			{
				case "Daylight Opening":
				case "Daylight Opening (Left to Right, Top to Bottom)":
				case "CL Coordinates from OS Glass (Continuous)":
				case "CL Coordinates from OS Unit (Continuous)":
					// Both vertical passes use the "Vertical" bar list, my_Vert_bar_count and
					// Vertical_arr. Only the question prefix, the flag array and the slot count
					// differ.
					for (p = 0; p <= 1; p++)
					{
						// p loops over the upper and the lower vertical bars
						if (p == 0)
						{
							arrLoc_type = "";
							off_arr = Vert_off_arr;
						}
						else
						{
							arrLoc_type = "Lower ";
							off_arr = Lower_Vert_off_arr;
						}
						if (p == 0)
						{
							arrLoc = my_Vert_quest_count;
						}
						else
						{
							arrLoc = my_Lower_Vert_quest_count;
						}
						// There is one slot per Specify question. In the first pass, each slot
						// holds the entered value turned into a daylight size.
						specifyArr_Vert = new float[arrLoc + 1];
						// calculate offset
						actualBarLocations_Vert = GetActualBarThicknessAndLocation(oGlass, "Vertical", my_Vert_bar_count, specifyArr_Vert.Length - 2, Vertical_arr, null, true);
						// When bars are returned, their thicknesses are summed into
						// Lower_Vertical_Bar_Constraint, replacing the TotalBarWidths figure. A
						// null or empty list keeps the earlier total.
						if (!(actualBarLocations_Vert is null) && actualBarLocations_Vert.Count > 0)
						{
							Lower_Vertical_Bar_Constraint = 0f;
							foreach (BarToThickness abl in actualBarLocations_Vert)
							{
								Lower_Vertical_Bar_Constraint += abl.BarThickness;
							}
						}
						// The cursor restarts at the first bar for every pass over the slots.
						my_loop_count = 0;
						{
							var forEnd = Information.UBound(specifyArr_Vert, 1);
							for (i = 1; i <= forEnd; i++)
							{
								if (!(actualBarLocations_Vert is null))
								{
									// The scan resumes at my_loop_count and takes the next bar
									// with a positive thickness, so zero entries are skipped.
									// prevArg changes only when the entry just before is also
									// positive. If no positive entry is left, both values carry
									// over.
									for (p_end = actualBarLocations_Vert.Count - 1, p_start = my_loop_count; p_start <= p_end; p_start++)
									{
										if (actualBarLocations_Vert[p_start].BarThickness > 0)
										{
											origthickness = actualBarLocations_Vert[p_start].BarThickness;
											if (p_start > 0 && actualBarLocations_Vert[p_start - 1].BarThickness > 0)
											{
												prevArg = actualBarLocations_Vert[p_start - 1].BarThickness;
											}
											my_loop_count = p_start + 1;
											break;
										}
									}
								}
								else
								{
									// Without a bar list, the thicknesses come by index: slot i
									// uses Vertical_arr[i - 1] and, after the first slot,
									// Vertical_arr[i - 2] as the previous bar.
									origthickness = Vertical_arr[i - 1];
									if (i > 1)
									{
										prevArg = Vertical_arr[i - 2];
									}
								}
								// Slot 1 turns a distance from the glass or unit edge to the first
								// bar's centerline into a daylight: add that edge, take off
								// NEGDO_StartX and half the bar. Value 10, StartX 0, NEGDO_StartX
								// 1 and bar 0.8 give 10 + 0 - 1 - 0.4 = 8.6.
								if (i == 1)
								{
									if (Strings.InStr(arg, "Daylight", CompareMethod.Binary) > 0)
									{
										specifyArr_Vert[i] = oGlass.Questions[arrLoc_type + "Vertical Specify " + Conversions.ToString(i)].CurrentFloatValue;
									}
									else if (Strings.InStr(arg, "Glass", CompareMethod.Binary) > 0)
									{
										specifyArr_Vert[i] = oGlass.Questions[arrLoc_type + "Vertical Specify " + Conversions.ToString(i)].CurrentFloatValue + oGlass.StartX - NEGDO_StartX - origthickness / 2;
									}
									else
									{
										// OS Unit Continuous
										specifyArr_Vert[i] = oGlass.Questions[arrLoc_type + "Vertical Specify " + Conversions.ToString(i)].CurrentFloatValue + window.StartX - NEGDO_StartX - origthickness / 2;
									}
								}
								else if (i == Information.UBound(specifyArr_Vert, 1))
								{
									// The last slot works from the far side. It is the value plus
									// the daylight right edge, less the glass or unit right edge,
									// less half of the previous bar. Value 10, daylight edge 39,
									// glass edge 40 and bar 0.8 give 8.6.
									if (Strings.InStr(arg, "Daylight", CompareMethod.Binary) > 0)
									{
										specifyArr_Vert[i] = oGlass.Questions[arrLoc_type + "Vertical Specify " + Conversions.ToString(i)].CurrentFloatValue;
									}
									else if (Strings.InStr(arg, "Glass", CompareMethod.Binary) > 0)
									{
										specifyArr_Vert[i] = oGlass.Questions[arrLoc_type + "Vertical Specify " + Conversions.ToString(i)].CurrentFloatValue + (NEGDO_StartX + NEGDO_width) - oGlass.StartX - oGlass.Width - prevArg / 2;
									}
									else
									{
										// OS Unit Continuous
										specifyArr_Vert[i] = oGlass.Questions[arrLoc_type + "Vertical Specify " + Conversions.ToString(i)].CurrentFloatValue + (NEGDO_StartX + NEGDO_width) - window.StartX - window.Width - prevArg / 2;
									}
								}
								else
								{
									// Used for "Continuous" switch selection
									if (Strings.InStr(arg, "Daylight", CompareMethod.Binary) > 0)
									{
										// Daylight types keep the entered value for middle slots.
										// Continuous types enter center-to-center distances, so
										// half of each neighbouring bar is taken off.
										specifyArr_Vert[i] = oGlass.Questions[arrLoc_type + "Vertical Specify " + Conversions.ToString(i)].CurrentFloatValue;
									}
									else if (Strings.InStr(arg, "Glass", CompareMethod.Binary) > 0)
									{
										specifyArr_Vert[i] = oGlass.Questions[arrLoc_type + "Vertical Specify " + Conversions.ToString(i)].CurrentFloatValue - prevArg / 2 - origthickness / 2;
									}
									else
									{
										// OS Unit
										specifyArr_Vert[i] = oGlass.Questions[arrLoc_type + "Vertical Specify " + Conversions.ToString(i)].CurrentFloatValue - prevArg / 2 - origthickness / 2;
									}
								}
								// A daylight below Prairie_Craftsmand_Size flags the slot. With
								// CustomSpecifyAllowZeroDLO, a value of exactly 0 is let through
								// unflagged, while any other small value is still flagged.
								vert_changed_welded = false;
								if (specifyArr_Vert[i] < Prairie_Craftsmand_Size)
								{
									if (JoineryI.CustomSpecifyAllowZeroDLO)
									{
										vert_changed_welded = specifyArr_Vert[i] != 0;
									}
									else
									{
										vert_changed_welded = true;
									}
									// When the flagged slot is the question recorded in
									// oPrevChangedQ and its value differs from that record, the
									// question is set back to the recorded value. The i-- repeats
									// the slot, which then compares the restored value with the
									// same record.
									if (vert_changed_welded && !(oPrevChangedQ is null))
									{
										if (Operators.CompareString(oPrevChangedQ.BackendName, arrLoc_type + "Vertical Specify " + Conversions.ToString(i), false) == 0 && oGlass.Questions[arrLoc_type + "Vertical Specify " + Conversions.ToString(i)].CurrentFloatValue != oPrevChangedQ.CurrentFloatValue)
										{
											//forces the question to be back to the valid value entered e.g. 0
											oGlass.Questions[arrLoc_type + "Vertical Specify " + Conversions.ToString(i)].CurrentFloatValue = oPrevChangedQ.CurrentFloatValue;
											i--;
										}
									}
								}
								// prevArg takes this slot's bar only when the slot passed the
								// check. Otherwise the older value carries on unless the next
								// lookup replaces it.
								if (!vert_changed_welded)
								{
									prevArg = origthickness;
								}
							}
						}
						// Remaining first sums the daylight of the fixed slots, and quest_count
						// counts them.
						Remaining = 0;
						quest_count = 0;
						{
							var forEnd = Information.UBound(off_arr, 1);
							for (i = 1; i <= forEnd; i++)
							{
								if (off_arr[i])
								{
									Remaining += specifyArr_Vert[i];
									// For Equal_CenterLines with a daylight type, the fixed values
									// are widened by bar halves read from up_Vertical_arr before
									// they are subtracted from the opening.
									if (JoineryI.DivisionType == DivisionType.Equal_CenterLines & Strings.InStr(arg, "Daylight", CompareMethod.Binary) > 0)
									{
										if (i == 1)
										{
											Remaining += up_Vertical_arr[i - 1] / 2;
										}
										else if (i == Information.UBound(off_arr, 1))
										{
											Remaining += up_Vertical_arr[i - 2] / 2;
										}
										else
										{
											Remaining += up_Vertical_arr[i - 1] / 2 + up_Vertical_arr[i - 1] / 2;
										}
									}
									quest_count++;
								}
							}
						}
						// The bar list is fetched again with up_Vertical_arr, and its sum again
						// replaces Lower_Vertical_Bar_Constraint. The free width is measured with
						// this second lookup.
						actualBarLocations_Vert = GetActualBarThicknessAndLocation(oGlass, "Vertical", my_Vert_bar_count, specifyArr_Vert.Length - 2, up_Vertical_arr, null, true);
						if (!(actualBarLocations_Vert is null) && actualBarLocations_Vert.Count > 0)
						{
							Lower_Vertical_Bar_Constraint = 0f;
							foreach (BarToThickness abl in actualBarLocations_Vert)
							{
								Lower_Vertical_Bar_Constraint += abl.BarThickness;
							}
						}
						// Remaining becomes the width left for the free slots. With NEGDO_width
						// 30, bars totalling 2 and fixed slots summing 8, it is 30 - 2 - 8 = 20.
						Remaining = NEGDO_width - Lower_Vertical_Bar_Constraint - Remaining;
						// A reset happens when there is more than one slot and every slot is
						// fixed, or when the fixed slots use up a positive opening. A single fixed
						// slot, or an opening of width 0, does not trigger it.
						if (quest_count > 1 && quest_count == arrLoc || (Remaining <= 0 && NEGDO_width > 0))
						{
							// Reallocating off_arr replaces only the local reference, so
							// Vert_off_arr and Lower_Vert_off_arr keep their flags. The Changed
							// questions cleared below are what the next call loads.
							off_arr = new bool[arrLoc + 1];
							{
								var forEnd = Information.UBound(off_arr, 1);
								// This runs from 0, so it writes "Changed 1" through "Changed
								// arrLoc".
								for (i = 0; i < forEnd; i++)
								{
									oGlass.Questions[arrLoc_type + "Vertical Changed " + Conversions.ToString(i + 1)].CurrentStringValue = "False";
								}
							}
							// A first reset sets the flag and repeats the call with the same
							// arguments. A reset inside that recall, with both questions given,
							// runs once more with none. A lasting failure thus goes three levels
							// deep; the third stops because oChangedQ is null.
							if (RecallValidateSpecifyOptions)
							{
								if (oChangedQ != null && oPrevChangedQ != null)
								{
									// restore to specify because calculation too small
									ValidateSpecifyOptions(oGlass);
								}
							}
							else
							{
								RecallValidateSpecifyOptions = true;
								ValidateSpecifyOptions(oGlass, oChangedQ, oPrevChangedQ);
							}
							// The flag is cleared on the way out of each reset level, and the
							// return skips the closing loop of this call, leaving the write-back
							// to the nested call.
							RecallValidateSpecifyOptions = false;
							return;
						}
						// quest_count now counts the free slots: the slot count less the fixed
						// ones.
						quest_count = arrLoc - quest_count;
						if (quest_count > 0)
						{
							// t is the even share: Remaining 20 over three free slots gives about
							// 6.67 each. When no slot is free, the Specify questions of this pass
							// are left as they were.
							t = Remaining / quest_count;
							my_loop_count = 0;
							{
								var forEnd = Information.UBound(off_arr, 1);
								for (i = 1; i <= forEnd; i++)
								{
									// Only free slots take t; fixed slots keep the daylight
									// converted in the first pass.
									if (!off_arr[i] & Information.UBound(specifyArr_Vert, 1) >= i)
									{
										specifyArr_Vert[i] = t;
									}
									if (!(actualBarLocations_Vert is null))
									{
										for (p_end = actualBarLocations_Vert.Count - 1, p_start = my_loop_count; p_start <= p_end; p_start++)
										{
											if (actualBarLocations_Vert[p_start].BarThickness > 0)
											{
												origthickness = actualBarLocations_Vert[p_start].BarThickness;
												if (p_start > 0 && actualBarLocations_Vert[p_start - 1].BarThickness > 0)
												{
													prevArg = actualBarLocations_Vert[p_start - 1].BarThickness;
												}
												my_loop_count = p_start + 1;
												break;
											}
										}
									}
									else
									{
										origthickness = Vertical_arr[i - 1];
										if (i > 1)
										{
											prevArg = Vertical_arr[i - 2];
										}
									}
									// Every slot, fixed or free, is now turned back from a
									// daylight size into the form the questions hold, reversing
									// the first-pass conversion.
									if (Strings.InStr(arg, "Daylight", CompareMethod.Binary) > 0)
									{
										// For Equal_CenterLines with a daylight type, only free
										// slots change. Half a bar is taken off at each bar side
										// they touch: one side for the end slots, two for middle
										// slots.
										if (JoineryI.DivisionType == DivisionType.Equal_CenterLines & !off_arr[i])
										{
											if (i == 1)
											{ // And first then subtract half barThick
												specifyArr_Vert[i] = specifyArr_Vert[i] - origthickness / 2;
											}
											else if (i == Information.UBound(off_arr, 1))
											{ // if last then subtract other bar thickness
												specifyArr_Vert[i] = specifyArr_Vert[i] - prevArg / 2;
											}
											else
											{ // others subtract both bar thicknesses
												specifyArr_Vert[i] = specifyArr_Vert[i] - (prevArg / 2 + origthickness / 2);
											}
										}
									}
									else if (Strings.InStr(arg, "Glass", CompareMethod.Binary) > 0)
									{
										// Glass types undo the first-pass offsets. Slot 1 gets
										// back the glass edge, NEGDO_StartX and half the bar, so
										// the 8.6 of the earlier example returns to 10 + 0 - 1 -
										// 0.4 reversed, that is 10.
										if (i == 1)
										{
											specifyArr_Vert[i] = specifyArr_Vert[i] - oGlass.StartX + NEGDO_StartX + origthickness / 2;
										}
										else if (i == Information.UBound(off_arr, 1))
										{
											specifyArr_Vert[i] = specifyArr_Vert[i] - (NEGDO_StartX + NEGDO_width) + oGlass.StartX + oGlass.Width + prevArg / 2;
										}
										else
										{
											specifyArr_Vert[i] = specifyArr_Vert[i] + prevArg / 2 + origthickness / 2;
										}
									}
									else
									{
										// OS Unit Continuous
										if (JoineryI.DivisionType == DivisionType.Equal_Daylights | JoineryI.DivisionType == DivisionType.Prairie)
										{
											// OS Unit types reverse the first-pass offsets fully
											// for Equal_Daylights and Prairie, using the window
											// edges and both bar halves.
											if (i == 1)
											{
												specifyArr_Vert[i] = specifyArr_Vert[i] - window.StartX + NEGDO_StartX + origthickness / 2;
											}
											else if (i == Information.UBound(off_arr, 1))
											{
												specifyArr_Vert[i] = specifyArr_Vert[i] - (NEGDO_StartX + NEGDO_width) + window.StartX + window.Width + prevArg / 2;
											}
											else
											{
												specifyArr_Vert[i] = specifyArr_Vert[i] + (prevArg / 2 + origthickness / 2);
											}
										}
										else
										{
											// For any other division type, only the two end slots
											// get the window edge offsets back, with no bar
											// halves, and middle slots keep their daylight value.
											if (i == 1)
											{
												specifyArr_Vert[i] = specifyArr_Vert[i] - window.StartX + NEGDO_StartX;
											}
											else if (i == Information.UBound(off_arr, 1))
											{
												specifyArr_Vert[i] = specifyArr_Vert[i] - (NEGDO_StartX + NEGDO_width) + window.StartX + window.Width;
											}
										}
									}
									// Unlike the first pass, the bar of every slot becomes the
									// previous bar for the next one.
									prevArg = origthickness;
								}
							}
							// Prairie_Craftsmand_Size minimum if Prairie Custom Specify Vertical Bar values are too small.
							if (JoineryI.DivisionType == DivisionType.Prairie | JoineryI.LadderType == LadderType.TopOnly_Prairie)
							{
								{
									var forEnd = Information.UBound(specifyArr_Vert, 1);
									for (i = 1; i <= forEnd; i++)
									{
										// The test groups as (first or last slot) and below
										// Prairie_Craftsmand_Size, because | binds tighter than
										// &&. A too-small edge is raised to
										// Prairie_Craftsman_Size, or to MinPrairieCraftsmanSize
										// when that is positive; with a minimum of 3, an edge of 2
										// becomes 3.
										if (i == 1 | i == Information.UBound(specifyArr_Vert, 1) && specifyArr_Vert[i] < Prairie_Craftsmand_Size)
										{
											specifyArr_Vert[i] = JoineryI.Prairie_Craftsman_Size;
											if (JoineryI.MinPrairieCraftsmanSize > 0)
											{
												specifyArr_Vert[i] = JoineryI.MinPrairieCraftsmanSize;
											}
										}
									}
								}
							}
							{
								// All slots are written back, including the fixed ones after their
								// round trip through both conversions.
								var forEnd = Information.UBound(specifyArr_Vert, 1);
								for (i = 1; i <= forEnd; i++)
								{
									// update the glass
									oGlass.Questions[arrLoc_type + "Vertical Specify " + Conversions.ToString(i)].CurrentFloatValue = specifyArr_Vert[i];
								}
							}
						}
					}
					// For a Frank ladder on a glass taller than wide, the first vertical whose
					// Changed flag reads FALSE, in any case, supplies my_frame_val. If every
					// vertical is fixed, my_frame_val keeps its initial 0.
					if (JoineryI.LadderType == GP5.LadderType.Frank && oGlass.Width < oGlass.Height)
					{
						for (i = 1; !(oGlass.Questions["Vertical Specify " + Conversions.ToString(i)] is null); i++)
						{
							if (Operators.CompareString(Strings.UCase(oGlass.Questions["Vertical Changed " + Conversions.ToString(i)].CurrentStringValue), "FALSE", false) == 0)
							{
								my_frame_val = oGlass.Questions["Vertical Specify " + Conversions.ToString(i)].CurrentFloatValue;
								break;
							}
						}
						// When twice that spacing plus Prairie_Craftsman_Size is below half the
						// glass height, upper horizontal slots take my_frame_val. With
						// my_frame_val 8, a size of 4 and a height of 60, 20 < 30, so they do.
						if (JoineryI.LadderType == GP5.LadderType.Frank & my_frame_val * 2 + JoineryI.Prairie_Craftsman_Size < oGlass.Height / 2)
						{
							// Reset Custom specify type
							oGlass.Questions["Custom Specify Type"].CurrentAnswer = oGlass.Questions["Custom Specify Type"].Answers["Daylight Opening"];
							for (i = 1; i <= my_Hor_quest_count; i++)
							{
								if (Strings.InStr(oGlass.Questions["Horizontal Bars"].CurrentStringValue, "Bottom", CompareMethod.Binary) > 0 & i == 1)
								{
									continue;
								}
								if (Strings.InStr(oGlass.Questions["Horizontal Bars"].CurrentStringValue, "Top", CompareMethod.Binary) > 0 & i == my_Hor_quest_count)
								{
									continue;
								}
								// Only the last three slots qualify, and the bottom first and top
								// last slots keep their preset. With five slots, slots 3 and 4
								// take my_frame_val, and slot 5 too when "Horizontal Bars" has no
								// Top.
								if (i > my_Hor_quest_count - 3 && Operators.CompareString(oGlass.Questions["Grille Division Type"].CurrentStringValue, "Custom Specify", false) != 0)
								{
									oGlass.Questions["Horizontal Specify " + Conversions.ToString(i)].CurrentFloatValue = my_frame_val;
									oGlass.Questions["Horizontal Changed " + Conversions.ToString(i)].CurrentStringValue = "TRUE";
									Hor_off_arr[i] = true;
								}
							}
						}
					}
					// ---------------------------- Analyze Horizontal arrays. -----------------------
					arrLoc = my_Hor_quest_count;
					// The horizontal pass has one slot per horizontal question and uses the same
					// conversions, with StartY and heights in place of StartX and widths.
					specifyArr_Vert = new float[arrLoc + 1];
					// calculate offset
					actualBarLocations_Vert = GetActualBarThicknessAndLocation(oGlass, "Horizontal", my_Hor_bar_count, specifyArr_Vert.Length - 2, Horizontal_arr, null, true);
					// Only this lookup sets Lower_Horizontal_Bar_Constraint for the pass; unlike
					// the vertical pass, there is no second fetch before Remaining is computed.
					if (!(actualBarLocations_Vert is null) && actualBarLocations_Vert.Count > 0)
					{
						Lower_Horizontal_Bar_Constraint = 0f;
						foreach (BarToThickness abl in actualBarLocations_Vert)
						{
							Lower_Horizontal_Bar_Constraint += abl.BarThickness;
						}
					}
					// Unless the direction reads Bottom to Top, the thickness array and bar list
					// are reversed. Through the alias, this also reverses up_Horizontal_arr for
					// the rest of the call.
					if (Strings.InStr(prev_arg, "Bottom to Top", CompareMethod.Binary) == 0)
					{
						Array.Reverse(Horizontal_arr);
						if (!(actualBarLocations_Vert is null))
						{
							actualBarLocations_Vert.Reverse();
						}
					}
					my_loop_count = 0;
					{
						var forEnd = Information.UBound(specifyArr_Vert, 1);
						for (i = 1; i <= forEnd; i++)
						{
							// i counts the visit and quest_count is the question it lands on. For
							// Top to Bottom with three slots, visits 1, 2 and 3 land on questions
							// 3, 2 and 1.
							if (Strings.InStr(prev_arg, "Bottom to Top", CompareMethod.Binary) > 0)
							{
								quest_count = i;
							}
							else
							{
								quest_count = Information.UBound(specifyArr_Vert, 1) + 1 - i;
							}
							if (!(actualBarLocations_Vert is null))
							{
								for (p_end = actualBarLocations_Vert.Count - 1, p_start = my_loop_count; p_start <= p_end; p_start++)
								{
									if (actualBarLocations_Vert[p_start].BarThickness > 0)
									{
										origthickness = actualBarLocations_Vert[p_start].BarThickness;
										if (p_start > 0 && actualBarLocations_Vert[p_start - 1].BarThickness > 0)
										{
											prevArg = actualBarLocations_Vert[p_start - 1].BarThickness;
										}
										my_loop_count = p_start + 1;
										break;
									}
								}
							}
							else
							{
								origthickness = Horizontal_arr[i - 1];
								if (i > 1)
								{
									prevArg = Horizontal_arr[i - 2];
								}
							}
							// The edge rules mirror the vertical ones with the bottom and top
							// edges of the glass or unit. They read and write slot quest_count,
							// not i.
							if (i == 1)
							{
								if (Strings.InStr(arg, "Daylight", CompareMethod.Binary) > 0)
								{
									specifyArr_Vert[quest_count] = oGlass.Questions["Horizontal Specify " + Conversions.ToString(quest_count)].CurrentFloatValue;
								}
								else if (Strings.InStr(arg, "Glass", CompareMethod.Binary) > 0)
								{
									specifyArr_Vert[quest_count] = oGlass.Questions["Horizontal Specify " + Conversions.ToString(quest_count)].CurrentFloatValue + oGlass.StartY - NEGDO_StartY - origthickness / 2;
								}
								else
								{
									// OS Unit Continuous
									specifyArr_Vert[quest_count] = oGlass.Questions["Horizontal Specify " + Conversions.ToString(quest_count)].CurrentFloatValue + window.StartY - NEGDO_StartY - origthickness / 2;
								}
							}
							else if (i == Information.UBound(specifyArr_Vert, 1))
							{
								if (Strings.InStr(arg, "Daylight", CompareMethod.Binary) > 0)
								{
									specifyArr_Vert[quest_count] = oGlass.Questions["Horizontal Specify " + Conversions.ToString(quest_count)].CurrentFloatValue;
								}
								else if (Strings.InStr(arg, "Glass", CompareMethod.Binary) > 0)
								{
									specifyArr_Vert[quest_count] = oGlass.Questions["Horizontal Specify " + Conversions.ToString(quest_count)].CurrentFloatValue + (NEGDO_StartY + NEGDO_height) - oGlass.StartY - oGlass.Height - prevArg / 2;
								}
								else
								{
									// OS Unit Continuous
									specifyArr_Vert[quest_count] = oGlass.Questions["Horizontal Specify " + Conversions.ToString(quest_count)].CurrentFloatValue + (NEGDO_StartY + NEGDO_height) - window.StartY - window.Height - prevArg / 2;
								}
							}
							else
							{
								// Used for "Continuous" switch selection
								if (Strings.InStr(arg, "Daylight", CompareMethod.Binary) > 0)
								{
									specifyArr_Vert[quest_count] = oGlass.Questions["Horizontal Specify " + Conversions.ToString(quest_count)].CurrentFloatValue;
								}
								else
								{
									// Middle horizontal slots use one center-to-center formula for
									// both the glass and unit types.
									specifyArr_Vert[quest_count] = oGlass.Questions["Horizontal Specify " + Conversions.ToString(quest_count)].CurrentFloatValue - prevArg / 2 - origthickness / 2;
								}
							}
							hor_changed_welded = false;
							// The same minimum check and revert as in the vertical pass apply,
							// matched against "Horizontal Specify" with the question number.
							if (specifyArr_Vert[quest_count] < Prairie_Craftsmand_Size)
							{
								if (JoineryI.CustomSpecifyAllowZeroDLO)
								{
									hor_changed_welded = specifyArr_Vert[quest_count] != 0;
								}
								else
								{
									hor_changed_welded = true;
								}
								if (hor_changed_welded && !(oPrevChangedQ is null))
								{
									if (Operators.CompareString(oPrevChangedQ.BackendName, "Horizontal Specify " + Conversions.ToString(quest_count), false) == 0 && oGlass.Questions["Horizontal Specify " + Conversions.ToString(quest_count)].CurrentFloatValue != oPrevChangedQ.CurrentFloatValue)
									{
										//forces the question to be back to the valid value entered e.g. 0
										oGlass.Questions["Horizontal Specify " + Conversions.ToString(quest_count)].CurrentFloatValue = oPrevChangedQ.CurrentFloatValue;
										i--;
									}
								}
							}
							if (!hor_changed_welded)
							{
								prevArg = origthickness;
							}
						}
					}
					// ---------------------------- Analyze total size remaining   -----------------------
					Remaining = 0;
					// Here i is the question number, since the first pass stored slots by
					// quest_count.
					quest_count = 0;
					{
						var forEnd = Information.UBound(Hor_off_arr, 1);
						for (i = 1; i <= forEnd; i++)
						{
							if (Hor_off_arr[i])
							{
								Remaining += specifyArr_Vert[i];
								// For Equal_CenterLines with a daylight type, the fixed horizontal
								// values are widened by the halves of the bars on either side,
								// read from up_Horizontal_arr.
								if (JoineryI.DivisionType == DivisionType.Equal_CenterLines & Strings.InStr(arg, "Daylight", CompareMethod.Binary) > 0)
								{
									if (i == 1)
									{
										Remaining += up_Horizontal_arr[i - 1] / 2;
									}
									else if (i == Information.UBound(Hor_off_arr, 1))
									{
										Remaining += up_Horizontal_arr[i - 2] / 2;
									}
									else
									{
										Remaining += up_Horizontal_arr[i - 2] / 2 + up_Horizontal_arr[i - 1] / 2;
									}
								}
								quest_count++;
							}
						}
					}
					// Remaining is the height left for free slots, using the bar total from the
					// single lookup above.
					Remaining = NEGDO_height - Lower_Horizontal_Bar_Constraint - Remaining;
					if (quest_count > 1 && quest_count == arrLoc || (Remaining <= 0 && NEGDO_height > 0))
					{
						// Unlike the vertical passes, this replaces Hor_off_arr itself. The return
						// below still comes before the closing loop, and the horizontal Changed
						// questions are cleared directly.
						Hor_off_arr = new bool[arrLoc + 1];
						{
							var forEnd = Information.UBound(Hor_off_arr, 1);
							for (i = 0; i < forEnd; i++)
							{
								oGlass.Questions["Horizontal Changed " + Conversions.ToString(i + 1)].CurrentStringValue = "False";
							}
						}
						// The recursion follows the same three-level pattern as the vertical
						// reset.
						if (RecallValidateSpecifyOptions)
						{
							if (oChangedQ != null && oPrevChangedQ != null)
							{
								// restore to specify because calculation too small
								ValidateSpecifyOptions(oGlass);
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
					quest_count = arrLoc - quest_count;
					if (quest_count > 0)
					{
						// t is the even share of the remaining height for each free horizontal
						// slot.
						t = Remaining / quest_count;
						// origthickness and prevArg start from 0. When the list path finds no
						// positive bar, the first slot adds no bar halves.
						origthickness = 0;
						prevArg = 0;
						my_loop_count = 0;
						{
							var forEnd = Information.UBound(Hor_off_arr, 1);
							for (i = 1; i <= forEnd; i++)
							{
								if (Strings.InStr(prev_arg, "Bottom to Top", CompareMethod.Binary) > 0)
								{
									quest_count = i;
								}
								else
								{
									quest_count = Information.UBound(Hor_off_arr, 1) + 1 - i;
								}
								// Only free slots take t, addressed by question number through
								// quest_count.
								if (!Hor_off_arr[quest_count] & Information.UBound(specifyArr_Vert, 1) >= quest_count)
								{
									specifyArr_Vert[quest_count] = t;
								}
								if (!(actualBarLocations_Vert is null))
								{
									for (p_end = actualBarLocations_Vert.Count - 1, p_start = my_loop_count; p_start <= p_end; p_start++)
									{
										if (actualBarLocations_Vert[p_start].BarThickness > 0)
										{
											origthickness = actualBarLocations_Vert[p_start].BarThickness;
											if (p_start > 0 && actualBarLocations_Vert[p_start - 1].BarThickness > 0)
											{
												prevArg = actualBarLocations_Vert[p_start - 1].BarThickness;
											}
											my_loop_count = p_start + 1;
											break;
										}
									}
								}
								else
								{
									// The fallback reads up_Horizontal_arr, which is the same
									// array as Horizontal_arr and so is reversed when the
									// direction is not Bottom to Top.
									origthickness = up_Horizontal_arr[i - 1];
									if (i > 1)
									{
										prevArg = up_Horizontal_arr[i - 2];
									}
								}
								// The reverse conversions match the vertical ones but index the
								// bar halves by visit i while writing slot quest_count.
								if (Strings.InStr(arg, "Daylight", CompareMethod.Binary) > 0)
								{
									if (JoineryI.DivisionType == DivisionType.Equal_CenterLines & !Hor_off_arr[quest_count])
									{
										if (i == 1)
										{
											specifyArr_Vert[quest_count] = specifyArr_Vert[quest_count] - up_Horizontal_arr[i - 1] / 2;
										}
										else if (i == Information.UBound(Hor_off_arr, 1))
										{
											specifyArr_Vert[quest_count] = specifyArr_Vert[quest_count] - up_Horizontal_arr[i - 2] / 2;
										}
										else
										{
											specifyArr_Vert[quest_count] = specifyArr_Vert[quest_count] - (up_Horizontal_arr[i - 2] / 2 + up_Horizontal_arr[i - 1] / 2);
										}
									}
								}
								else if (Strings.InStr(arg, "Glass", CompareMethod.Binary) > 0)
								{
									if (i == 1)
									{
										specifyArr_Vert[quest_count] = specifyArr_Vert[quest_count] - oGlass.StartY + NEGDO_StartY + origthickness / 2;
									}
									else if (i == Information.UBound(Hor_off_arr, 1))
									{
										specifyArr_Vert[quest_count] = specifyArr_Vert[quest_count] - (NEGDO_StartY + NEGDO_height) + oGlass.StartY + oGlass.Height + prevArg / 2;
									}
									else
									{
										specifyArr_Vert[quest_count] = specifyArr_Vert[quest_count] + prevArg / 2 + origthickness / 2;
									}
								}
								else
								{
									// OS Unit Continuous
									if (JoineryI.DivisionType == DivisionType.Equal_Daylights | JoineryI.DivisionType == DivisionType.Prairie)
									{
										if (i == 1)
										{
											specifyArr_Vert[quest_count] = specifyArr_Vert[quest_count] - window.StartY + NEGDO_StartY + origthickness / 2;
										}
										else if (i == Information.UBound(Hor_off_arr, 1))
										{
											specifyArr_Vert[quest_count] = specifyArr_Vert[quest_count] - (NEGDO_StartY + NEGDO_height) + window.StartY + window.Height + prevArg / 2;
										}
										else
										{
											specifyArr_Vert[quest_count] = specifyArr_Vert[quest_count] + (prevArg / 2 + origthickness / 2);
										}
									}
									else
									{
										if (i == 1)
										{
											specifyArr_Vert[quest_count] = specifyArr_Vert[quest_count] - window.StartY + NEGDO_StartY;
										}
										else if (i == Information.UBound(Hor_off_arr, 1))
										{
											specifyArr_Vert[quest_count] = specifyArr_Vert[quest_count] - (NEGDO_StartY + NEGDO_height) + window.StartY + window.Height;
										}
									}
								}
								prevArg = origthickness;
							}
						}
						// Prairie_Craftsmand_Size minimum if Prairie Custom Specify Horizontal Bar values are too small.
						if (JoineryI.DivisionType == DivisionType.Prairie | JoineryI.LadderType == LadderType.TopOnly_Prairie)
						{
							{
								// Horizontal edge slots get the same Prairie minimum as vertical
								// ones, tested on slot indexes, not visit order.
								var forEnd = Information.UBound(specifyArr_Vert, 1);
								for (i = 1; i <= forEnd; i++)
								{
									if (i == 1 | i == Information.UBound(specifyArr_Vert, 1) && specifyArr_Vert[i] < Prairie_Craftsmand_Size)
									{
										specifyArr_Vert[i] = JoineryI.Prairie_Craftsman_Size;
										if (JoineryI.MinPrairieCraftsmanSize > 0)
										{
											specifyArr_Vert[i] = JoineryI.MinPrairieCraftsmanSize;
										}
									}
								}
							}
						}
						{
							// Every horizontal slot is written back by question number.
							var forEnd = Information.UBound(specifyArr_Vert, 1);
							for (i = 1; i <= forEnd; i++)
							{
								// update the glass
								oGlass.Questions["Horizontal Specify " + Conversions.ToString(i)].CurrentFloatValue = specifyArr_Vert[i];
							}
						}
					}
					break;
				// Baseline types hold absolute centerline coordinates from the glass edge. The
				// first pass only checks the daylights between them, and the coordinates are
				// rewritten only when no slot in the pass is fixed.
				case "CL Coordinates from OS Glass (Baseline)":
					for (p = 0; p <= 1; p++)
					{
						// p loops over the upper and the lower vertical bars
						if (p == 0)
						{
							arrLoc_type = "";
							off_arr = Vert_off_arr;
						}
						else
						{
							arrLoc_type = "Lower ";
							off_arr = Lower_Vert_off_arr;
						}
						// arrLoc is the question count less one. With four vertical questions,
						// slots 1 to 3 are checked, and question 4 changes only through the even
						// split.
						arrLoc = off_arr.Length - 2;
						specifyArr_Vert = new float[arrLoc + 1];
						// calculate offset
						actualBarLocations_Vert = GetActualBarThicknessAndLocation(oGlass, "Vertical", my_Vert_bar_count, specifyArr_Vert.Length - 2, Vertical_arr, null, true);
						if (!(actualBarLocations_Vert is null) && actualBarLocations_Vert.Count > 0)
						{
							Lower_Vertical_Bar_Constraint = 0f;
							foreach (BarToThickness abl in actualBarLocations_Vert)
							{
								Lower_Vertical_Bar_Constraint += abl.BarThickness;
							}
						}
						my_loop_count = 0;
						{
							var forEnd = Information.UBound(specifyArr_Vert, 1);
							for (i = 1; i <= forEnd; i++)
							{
								if (!(actualBarLocations_Vert is null))
								{
									for (p_end = actualBarLocations_Vert.Count - 1, p_start = my_loop_count; p_start <= p_end; p_start++)
									{
										if (actualBarLocations_Vert[p_start].BarThickness > 0)
										{
											origthickness = actualBarLocations_Vert[p_start].BarThickness;
											if (p_start > 0 && actualBarLocations_Vert[p_start - 1].BarThickness > 0)
											{
												prevArg = actualBarLocations_Vert[p_start - 1].BarThickness;
											}
											my_loop_count = p_start + 1;
											break;
										}
									}
								}
								else
								{
									origthickness = Vertical_arr[i - 1];
									if (i > 1)
									{
										prevArg = Vertical_arr[i - 2];
									}
								}
								// Slot 1 turns the first coordinate into a daylight in the same
								// way as the continuous types, from the glass edge.
								if (i == 1)
								{
									if (Strings.InStr(arg, "Glass", CompareMethod.Binary) > 0)
									{
										specifyArr_Vert[i] = oGlass.Questions[arrLoc_type + "Vertical Specify " + Conversions.ToString(i)].CurrentFloatValue + oGlass.StartX - NEGDO_StartX - origthickness / 2;
									}
									else
									{
										specifyArr_Vert[i] = oGlass.Questions[arrLoc_type + "Vertical Specify " + Conversions.ToString(i)].CurrentFloatValue + window.StartX - NEGDO_StartX - origthickness / 2;
									}
								}
								else
								{
									// Later slots are differences of consecutive coordinates less
									// two half bars. Coordinates 10 and 25 with bars of 1 give 25
									// - 10 - 0.5 - 0.5 = 14. These daylights feed only the minimum
									// check and are not written back.
									specifyArr_Vert[i] = oGlass.Questions[arrLoc_type + "Vertical Specify " + Conversions.ToString(i)].CurrentFloatValue - oGlass.Questions[arrLoc_type + "Vertical Specify " + Conversions.ToString(i - 1)].CurrentFloatValue - prevArg / 2 - origthickness / 2;
								}
								vert_changed_welded = false;
								if (specifyArr_Vert[i] < Prairie_Craftsmand_Size)
								{
									if (JoineryI.CustomSpecifyAllowZeroDLO)
									{
										vert_changed_welded = specifyArr_Vert[i] != 0;
									}
									else
									{
										vert_changed_welded = true;
									}
									if (vert_changed_welded && !(oPrevChangedQ is null))
									{
										if (Operators.CompareString(oPrevChangedQ.BackendName, arrLoc_type + "Vertical Specify " + Conversions.ToString(i), false) == 0 && oGlass.Questions[arrLoc_type + "Vertical Specify " + Conversions.ToString(i)].CurrentFloatValue != oPrevChangedQ.CurrentFloatValue)
										{
											//forces the question to be back to the valid value entered e.g. 0
											oGlass.Questions[arrLoc_type + "Vertical Specify " + Conversions.ToString(i)].CurrentFloatValue = oPrevChangedQ.CurrentFloatValue;
											i--;
										}
									}
								}
								if (!vert_changed_welded)
								{
									prevArg = origthickness;
								}
							}
						}
						// distribute the remaining amount to the bars because nothing has been specified
						val_change_back = true;
						{
							// The even split runs only when no flag in the pass is set, so a
							// single fixed slot leaves every coordinate as entered.
							var forEnd = Information.UBound(off_arr, 1);
							for (i = 1; i <= forEnd; i++)
							{
								if (off_arr[i])
								{
									val_change_back = false;
									break;
								}
							}
						}
						if (val_change_back)
						{
							// With NumberWideReference Daylight_Opening, the free width is divided
							// by Number Wide, otherwise by Number Wide + 1. Width 30, bars 3 and
							// Number Wide 3 give 27 / 4 = 6.75 in the second case. The lower pass
							// reads "Lower Number Wide".
							if (JoineryI.NumberWideReference == WideHighReference.Daylight_Opening)
							{
								t = (NEGDO_width - Lower_Vertical_Bar_Constraint) / oGlass.Questions[arrLoc_type + "Number Wide"].CurrentFloatValue;
							}
							else
							{
								t = (NEGDO_width - Lower_Vertical_Bar_Constraint) / (oGlass.Questions[arrLoc_type + "Number Wide"].CurrentFloatValue + 1);
							}
							// The first coordinate is the share moved from the daylight frame into
							// the glass frame, plus half the first bar. Each later one adds t, and
							// the last also adds the gap from the daylight right edge to the glass
							// right edge.
							oGlass.Questions[arrLoc_type + "Vertical Specify 1"].CurrentFloatValue = t - oGlass.StartX + NEGDO_StartX + Vertical_arr[0] / 2;
							{
								var forEnd = Information.UBound(off_arr, 1);
								for (i = 2; i <= forEnd; i++)
								{
									if (i == Information.UBound(off_arr, 1))
									{
										oGlass.Questions[arrLoc_type + "Vertical Specify " + Conversions.ToString(i)].CurrentFloatValue = oGlass.Questions[arrLoc_type + "Vertical Specify " + Conversions.ToString(i - 1)].CurrentFloatValue + t - (NEGDO_StartX + NEGDO_width) + oGlass.StartX + oGlass.Width;
									}
									else
									{
										oGlass.Questions[arrLoc_type + "Vertical Specify " + Conversions.ToString(i)].CurrentFloatValue = oGlass.Questions[arrLoc_type + "Vertical Specify " + Conversions.ToString(i - 1)].CurrentFloatValue + t;
									}
								}
							}
						}
					}
					// -------------------------------- Analyze Horizontal arrays
					arrLoc = my_Hor_quest_count - 1;
					// The horizontal baseline pass also checks one fewer slot than there are
					// horizontal questions.
					specifyArr_Vert = new float[arrLoc + 1];
					// calculate offset
					actualBarLocations_Vert = GetActualBarThicknessAndLocation(oGlass, "Horizontal", my_Hor_bar_count, specifyArr_Vert.Length - 2, Horizontal_arr, null, true);
					if (!(actualBarLocations_Vert is null) && actualBarLocations_Vert.Count > 0)
					{
						Lower_Horizontal_Bar_Constraint = 0f;
						foreach (BarToThickness abl in actualBarLocations_Vert)
						{
							Lower_Horizontal_Bar_Constraint += abl.BarThickness;
						}
					}
					if (Strings.InStr(prev_arg, "Bottom to Top", CompareMethod.Binary) == 0)
					{
						Array.Reverse(Horizontal_arr);
						if (!(actualBarLocations_Vert is null))
						{
							actualBarLocations_Vert.Reverse();
						}
					}
					my_loop_count = 0;
					{
						var forEnd = Information.UBound(specifyArr_Vert, 1);
						for (i = 1; i <= forEnd; i++)
						{
							if (Strings.InStr(prev_arg, "Bottom to Top", CompareMethod.Binary) > 0)
							{
								quest_count = i;
							}
							else
							{
								quest_count = Information.UBound(specifyArr_Vert, 1) + 1 - i;
							}
							if (!(actualBarLocations_Vert is null))
							{
								for (p_end = actualBarLocations_Vert.Count - 1, p_start = my_loop_count; p_start <= p_end; p_start++)
								{
									if (actualBarLocations_Vert[p_start].BarThickness > 0)
									{
										origthickness = actualBarLocations_Vert[p_start].BarThickness;
										if (p_start > 0 && actualBarLocations_Vert[p_start - 1].BarThickness > 0)
										{
											prevArg = actualBarLocations_Vert[p_start - 1].BarThickness;
										}
										my_loop_count = p_start + 1;
										break;
									}
								}
							}
							else
							{
								origthickness = Horizontal_arr[i - 1];
								if (i > 1)
								{
									prevArg = Horizontal_arr[i - 2];
								}
							}
							if (i == 1)
							{
								if (Strings.InStr(arg, "Daylight", CompareMethod.Binary) > 0)
								{
									specifyArr_Vert[quest_count] = oGlass.Questions["Horizontal Specify " + Conversions.ToString(quest_count)].CurrentFloatValue;
								}
								else if (Strings.InStr(arg, "Glass", CompareMethod.Binary) > 0)
								{
									specifyArr_Vert[quest_count] = oGlass.Questions["Horizontal Specify " + Conversions.ToString(quest_count)].CurrentFloatValue + oGlass.StartY - NEGDO_StartY - origthickness / 2;
								}
								else
								{
									// OS Unit Continuous
									specifyArr_Vert[quest_count] = oGlass.Questions["Horizontal Specify " + Conversions.ToString(quest_count)].CurrentFloatValue + window.StartY - NEGDO_StartY - origthickness / 2;
								}
							}
							else if (i == Information.UBound(specifyArr_Vert, 1))
							{
								if (Strings.InStr(arg, "Daylight", CompareMethod.Binary) > 0)
								{
									specifyArr_Vert[quest_count] = oGlass.Questions["Horizontal Specify " + Conversions.ToString(quest_count)].CurrentFloatValue;
								}
								else if (Strings.InStr(arg, "Glass", CompareMethod.Binary) > 0)
								{
									specifyArr_Vert[quest_count] = oGlass.Questions["Horizontal Specify " + Conversions.ToString(quest_count)].CurrentFloatValue + (NEGDO_StartY + NEGDO_height) - oGlass.StartY - oGlass.Height - prevArg / 2;
								}
								else
								{
									// OS Unit Continuous
									specifyArr_Vert[quest_count] = oGlass.Questions["Horizontal Specify " + Conversions.ToString(quest_count)].CurrentFloatValue + (NEGDO_StartY + NEGDO_height) - window.StartY - window.Height - prevArg / 2;
								}
							}
							else
							{
								// Used for "Continuous" switch selection
								if (Strings.InStr(arg, "Daylight", CompareMethod.Binary) > 0)
								{
									specifyArr_Vert[quest_count] = oGlass.Questions["Horizontal Specify " + Conversions.ToString(quest_count)].CurrentFloatValue;
								}
								else
								{
									specifyArr_Vert[quest_count] = oGlass.Questions["Horizontal Specify " + Conversions.ToString(quest_count)].CurrentFloatValue - prevArg / 2 - origthickness / 2;
								}
							}
							// The block above sets each slot by the continuous formulas, and this
							// block overwrites it with the baseline rule. Only the coordinate
							// difference therefore reaches the check.
							if (i == 1)
							{
								if (Strings.InStr(arg, "Glass", CompareMethod.Binary) > 0)
								{
									specifyArr_Vert[quest_count] = oGlass.Questions["Horizontal Specify " + Conversions.ToString(quest_count)].CurrentFloatValue + oGlass.StartY - NEGDO_StartY - origthickness / 2;
								}
								else
								{
									// OS Unit Continuous
									specifyArr_Vert[quest_count] = oGlass.Questions["Horizontal Specify " + Conversions.ToString(quest_count)].CurrentFloatValue + window.StartY - NEGDO_StartY - origthickness / 2;
								}
							}
							else
							{
								// For Top to Bottom, quest_count - 1 is the question just visited
								// before this one, so the difference runs between neighbouring
								// coordinates.
								specifyArr_Vert[quest_count] = oGlass.Questions["Horizontal Specify " + Conversions.ToString(quest_count)].CurrentFloatValue - oGlass.Questions["Horizontal Specify " + Conversions.ToString(quest_count - 1)].CurrentFloatValue - prevArg / 2 - origthickness / 2;
							}
							hor_changed_welded = false;
							if (specifyArr_Vert[quest_count] < Prairie_Craftsmand_Size)
							{
								if (JoineryI.CustomSpecifyAllowZeroDLO)
								{
									hor_changed_welded = specifyArr_Vert[quest_count] != 0;
								}
								else
								{
									hor_changed_welded = true;
								}
								if (hor_changed_welded && !(oPrevChangedQ is null))
								{
									if (Operators.CompareString(oPrevChangedQ.BackendName, "Horizontal Specify " + Conversions.ToString(quest_count), false) == 0 && oGlass.Questions["Horizontal Specify " + Conversions.ToString(quest_count)].CurrentFloatValue != oPrevChangedQ.CurrentFloatValue)
									{
										//forces the question to be back to the valid value entered e.g. 0
										oGlass.Questions["Horizontal Specify " + Conversions.ToString(quest_count)].CurrentFloatValue = oPrevChangedQ.CurrentFloatValue;
										i--;
									}
								}
							}
							if (!hor_changed_welded)
							{
								prevArg = origthickness;
							}
						}
					}
					// If no Horizontal bar has been specified,
					// then split the remaining area evenly between them...
					val_change_back = true;
					{
						// As for verticals, a single fixed horizontal slot leaves all horizontal
						// coordinates untouched.
						var forEnd = Information.UBound(Hor_off_arr, 1);
						for (i = 1; i <= forEnd; i++)
						{
							if (Hor_off_arr[i])
							{
								val_change_back = false;
								break;
							}
						}
					}
					if (val_change_back)
					{
						if (JoineryI.NumberHighReference == WideHighReference.Daylight_Opening)
						{
							// The horizontal share uses NumberHighReference and "Number High" in
							// the same way as the vertical share uses the wide settings.
							t = (NEGDO_height - Lower_Horizontal_Bar_Constraint) / oGlass.Questions["Number High"].CurrentFloatValue;
						}
						else
						{
							t = (NEGDO_height - Lower_Horizontal_Bar_Constraint) / (oGlass.Questions["Number High"].CurrentFloatValue + 1);
						}
						// "Horizontal Specify 1" is the share moved into the glass frame, with no
						// half bar added. Later coordinates add t, and the last adds the gap from
						// the daylight top to the glass top.
						oGlass.Questions["Horizontal Specify 1"].CurrentFloatValue = t - oGlass.StartY + NEGDO_StartY;
						{
							var forEnd = Information.UBound(Hor_off_arr, 1);
							for (i = 2; i <= forEnd; i++)
							{
								if (i == Information.UBound(Hor_off_arr, 1))
								{
									oGlass.Questions["Horizontal Specify " + Conversions.ToString(i)].CurrentFloatValue = oGlass.Questions["Horizontal Specify " + Conversions.ToString(i - 1)].CurrentFloatValue + t - (NEGDO_StartY + NEGDO_height) + oGlass.StartY + oGlass.Height;
								}
								else
								{
									oGlass.Questions["Horizontal Specify " + Conversions.ToString(i)].CurrentFloatValue = oGlass.Questions["Horizontal Specify " + Conversions.ToString(i - 1)].CurrentFloatValue + t;
								}
							}
						}
					}
					break;
				// The unit baseline follows the glass baseline flow, but the first slot is
				// measured from window.StartX. Its even split also adds bar halves between
				// coordinates.
				case "CL Coordinates from OS Unit":
					for (p = 0; p <= 1; p++)
					{
						// p loops over the upper and the lower vertical bars
						if (p == 0)
						{
							arrLoc_type = "";
							off_arr = Vert_off_arr;
						}
						else
						{
							arrLoc_type = "Lower ";
							off_arr = Lower_Vert_off_arr;
						}
						// As in the glass baseline, the last vertical question is outside the
						// checked slots.
						arrLoc = off_arr.Length - 2;
						specifyArr_Vert = new float[arrLoc + 1];
						// calculate offset
						actualBarLocations_Vert = GetActualBarThicknessAndLocation(oGlass, "Vertical", my_Vert_bar_count, specifyArr_Vert.Length - 2, Vertical_arr, null, true);
						if (!(actualBarLocations_Vert is null) && actualBarLocations_Vert.Count > 0)
						{
							Lower_Vertical_Bar_Constraint = 0f;
							foreach (BarToThickness abl in actualBarLocations_Vert)
							{
								Lower_Vertical_Bar_Constraint += abl.BarThickness;
							}
						}
						my_loop_count = 0;
						{
							var forEnd = Information.UBound(specifyArr_Vert, 1);
							for (i = 1; i <= forEnd; i++)
							{
								if (!(actualBarLocations_Vert is null))
								{
									for (p_end = actualBarLocations_Vert.Count - 1, p_start = my_loop_count; p_start <= p_end; p_start++)
									{
										if (actualBarLocations_Vert[p_start].BarThickness > 0)
										{
											origthickness = actualBarLocations_Vert[p_start].BarThickness;
											if (p_start > 0 && actualBarLocations_Vert[p_start - 1].BarThickness > 0)
											{
												prevArg = actualBarLocations_Vert[p_start - 1].BarThickness;
											}
											my_loop_count = p_start + 1;
											break;
										}
									}
								}
								else
								{
									origthickness = Vertical_arr[i - 1];
									if (i > 1)
									{
										prevArg = Vertical_arr[i - 2];
									}
								}
								if (i == 1)
								{
									if (Strings.InStr(arg, "Glass", CompareMethod.Binary) > 0)
									{
										specifyArr_Vert[i] = oGlass.Questions[arrLoc_type + "Vertical Specify " + Conversions.ToString(i)].CurrentFloatValue + oGlass.StartX - NEGDO_StartX - origthickness / 2;
									}
									else
									{
										specifyArr_Vert[i] = oGlass.Questions[arrLoc_type + "Vertical Specify " + Conversions.ToString(i)].CurrentFloatValue + window.StartX - NEGDO_StartX - origthickness / 2;
									}
								}
								else
								{
									specifyArr_Vert[i] = oGlass.Questions[arrLoc_type + "Vertical Specify " + Conversions.ToString(i)].CurrentFloatValue - oGlass.Questions[arrLoc_type + "Vertical Specify " + Conversions.ToString(i - 1)].CurrentFloatValue - prevArg / 2 - origthickness / 2;
								}
								vert_changed_welded = false;
								if (specifyArr_Vert[i] < Prairie_Craftsmand_Size)
								{
									if (JoineryI.CustomSpecifyAllowZeroDLO)
									{
										vert_changed_welded = specifyArr_Vert[i] != 0;
									}
									else
									{
										vert_changed_welded = true;
									}
									if (vert_changed_welded && !(oPrevChangedQ is null))
									{
										if (Operators.CompareString(oPrevChangedQ.BackendName, arrLoc_type + "Vertical Specify " + Conversions.ToString(i), false) == 0 && oGlass.Questions[arrLoc_type + "Vertical Specify " + Conversions.ToString(i)].CurrentFloatValue != oPrevChangedQ.CurrentFloatValue)
										{
											//forces the question to be back to the valid value entered e.g. 0
											oGlass.Questions[arrLoc_type + "Vertical Specify " + Conversions.ToString(i)].CurrentFloatValue = oPrevChangedQ.CurrentFloatValue;
											i--;
										}
									}
								}
								if (!vert_changed_welded)
								{
									prevArg = origthickness;
								}
							}
						}
						// distribute the remaining amount to the bars because nothing has been specified
						val_change_back = true;
						{
							var forEnd = Information.UBound(off_arr, 1);
							for (i = 1; i <= forEnd; i++)
							{
								if (off_arr[i])
								{
									val_change_back = false;
									break;
								}
							}
						}
						if (val_change_back)
						{
							// This split subtracts Vertical_Bar_Constraint, the TotalBarWidths
							// figure for up_Vertical_arr, not the list sum computed in this pass.
							if (JoineryI.NumberWideReference == WideHighReference.Daylight_Opening)
							{
								t = (NEGDO_width - Vertical_Bar_Constraint) / oGlass.Questions[arrLoc_type + "Number Wide"].CurrentFloatValue;
							}
							else
							{
								t = (NEGDO_width - Vertical_Bar_Constraint) / (oGlass.Questions[arrLoc_type + "Number Wide"].CurrentFloatValue + 1);
							}
							// The first coordinate is daylight start plus t plus half the first
							// bar, less window.StartX. With NEGDO_StartX 2, t 6, a bar of 1 and a
							// window at 0, it is 8.5.
							oGlass.Questions[arrLoc_type + "Vertical Specify 1"].CurrentFloatValue = NEGDO_StartX + t + Vertical_arr[0] / 2 - window.StartX;
							{
								// The loop ends one before the last flag index, so the last
								// Vertical Specify question keeps its value here.
								var forEnd = Information.UBound(off_arr, 1) - 1;
								for (i = 2; i <= forEnd; i++)
								{
									// Each coordinate adds the step plus half of the previous bar
									// and half of the next bar.
									oGlass.Questions[arrLoc_type + "Vertical Specify " + Conversions.ToString(i)].CurrentFloatValue = oGlass.Questions[arrLoc_type + "Vertical Specify " + Conversions.ToString(i - 1)].CurrentFloatValue + t + Vertical_arr[i - 2] / 2 + Vertical_arr[i - 1] / 2;
								}
							}
						}
					}
					// -------------------------------- Analyze Horizontal arrays
					arrLoc = my_Hor_quest_count - 1;
					// The horizontal unit pass checks one fewer slot than there are horizontal
					// questions, and reverses the bar data as before.
					specifyArr_Vert = new float[arrLoc + 1];
					// calculate offset
					actualBarLocations_Vert = GetActualBarThicknessAndLocation(oGlass, "Horizontal", my_Hor_bar_count, specifyArr_Vert.Length - 2, Horizontal_arr, null, true);
					if (!(actualBarLocations_Vert is null) && actualBarLocations_Vert.Count > 0)
					{
						Lower_Horizontal_Bar_Constraint = 0f;
						foreach (BarToThickness abl in actualBarLocations_Vert)
						{
							Lower_Horizontal_Bar_Constraint += abl.BarThickness;
						}
					}
					if (Strings.InStr(prev_arg, "Bottom to Top", CompareMethod.Binary) == 0)
					{
						Array.Reverse(Horizontal_arr);
						if (!(actualBarLocations_Vert is null))
						{
							actualBarLocations_Vert.Reverse();
						}
					}
					my_loop_count = 0;
					{
						var forEnd = Information.UBound(specifyArr_Vert, 1);
						for (i = 1; i <= forEnd; i++)
						{
							if (Strings.InStr(prev_arg, "Bottom to Top", CompareMethod.Binary) > 0)
							{
								quest_count = i;
							}
							else
							{
								quest_count = Information.UBound(specifyArr_Vert, 1) + 1 - i;
							}
							if (!(actualBarLocations_Vert is null))
							{
								for (p_end = actualBarLocations_Vert.Count - 1, p_start = my_loop_count; p_start <= p_end; p_start++)
								{
									if (actualBarLocations_Vert[p_start].BarThickness > 0)
									{
										origthickness = actualBarLocations_Vert[p_start].BarThickness;
										if (p_start > 0 && actualBarLocations_Vert[p_start - 1].BarThickness > 0)
										{
											prevArg = actualBarLocations_Vert[p_start - 1].BarThickness;
										}
										my_loop_count = p_start + 1;
										break;
									}
								}
							}
							else
							{
								origthickness = Horizontal_arr[i - 1];
								if (i > 1)
								{
									prevArg = Horizontal_arr[i - 2];
								}
							}
							if (i == 1)
							{
								if (Strings.InStr(arg, "Daylight", CompareMethod.Binary) > 0)
								{
									specifyArr_Vert[quest_count] = oGlass.Questions["Horizontal Specify " + Conversions.ToString(quest_count)].CurrentFloatValue;
								}
								else if (Strings.InStr(arg, "Glass", CompareMethod.Binary) > 0)
								{
									specifyArr_Vert[quest_count] = oGlass.Questions["Horizontal Specify " + Conversions.ToString(quest_count)].CurrentFloatValue + oGlass.StartY - NEGDO_StartY - origthickness / 2;
								}
								else
								{
									// OS Unit Continuous
									specifyArr_Vert[quest_count] = oGlass.Questions["Horizontal Specify " + Conversions.ToString(quest_count)].CurrentFloatValue + window.StartY - NEGDO_StartY - origthickness / 2;
								}
							}
							else if (i == Information.UBound(specifyArr_Vert, 1))
							{
								if (Strings.InStr(arg, "Daylight", CompareMethod.Binary) > 0)
								{
									specifyArr_Vert[quest_count] = oGlass.Questions["Horizontal Specify " + Conversions.ToString(quest_count)].CurrentFloatValue;
								}
								else if (Strings.InStr(arg, "Glass", CompareMethod.Binary) > 0)
								{
									specifyArr_Vert[quest_count] = oGlass.Questions["Horizontal Specify " + Conversions.ToString(quest_count)].CurrentFloatValue + (NEGDO_StartY + NEGDO_height) - oGlass.StartY - oGlass.Height - prevArg / 2;
								}
								else
								{
									// OS Unit Continuous
									specifyArr_Vert[quest_count] = oGlass.Questions["Horizontal Specify " + Conversions.ToString(quest_count)].CurrentFloatValue + (NEGDO_StartY + NEGDO_height) - window.StartY - window.Height - prevArg / 2;
								}
							}
							else
							{
								// Used for "Continuous" switch selection
								if (Strings.InStr(arg, "Daylight", CompareMethod.Binary) > 0)
								{
									specifyArr_Vert[quest_count] = oGlass.Questions["Horizontal Specify " + Conversions.ToString(quest_count)].CurrentFloatValue;
								}
								else
								{
									specifyArr_Vert[quest_count] = oGlass.Questions["Horizontal Specify " + Conversions.ToString(quest_count)].CurrentFloatValue - prevArg / 2 - origthickness / 2;
								}
							}
							// This second assignment replaces the continuous-formula value set
							// just above, measuring the first slot from the unit edge.
							if (i == 1)
							{
								if (Strings.InStr(arg, "Glass", CompareMethod.Binary) > 0)
								{
									specifyArr_Vert[quest_count] = oGlass.Questions["Horizontal Specify " + Conversions.ToString(quest_count)].CurrentFloatValue + oGlass.StartY - NEGDO_StartY - origthickness / 2;
								}
								else
								{
									// OS Unit Continuous
									specifyArr_Vert[quest_count] = oGlass.Questions["Horizontal Specify " + Conversions.ToString(quest_count)].CurrentFloatValue + window.StartY - NEGDO_StartY - origthickness / 2;
								}
							}
							else
							{
								specifyArr_Vert[quest_count] = oGlass.Questions["Horizontal Specify " + Conversions.ToString(quest_count)].CurrentFloatValue - oGlass.Questions["Horizontal Specify " + Conversions.ToString(quest_count - 1)].CurrentFloatValue - prevArg / 2 - origthickness / 2;
							}
							hor_changed_welded = false;
							if (specifyArr_Vert[quest_count] < Prairie_Craftsmand_Size)
							{
								if (JoineryI.CustomSpecifyAllowZeroDLO)
								{
									hor_changed_welded = specifyArr_Vert[quest_count] != 0;
								}
								else
								{
									hor_changed_welded = true;
								}
								if (hor_changed_welded && !(oPrevChangedQ is null))
								{
									if (Operators.CompareString(oPrevChangedQ.BackendName, "Horizontal Specify " + Conversions.ToString(quest_count), false) == 0 && oGlass.Questions["Horizontal Specify " + Conversions.ToString(quest_count)].CurrentFloatValue != oPrevChangedQ.CurrentFloatValue)
									{
										//forces the question to be back to the valid value entered e.g. 0
										oGlass.Questions["Horizontal Specify " + Conversions.ToString(quest_count)].CurrentFloatValue = oPrevChangedQ.CurrentFloatValue;
										i--;
									}
								}
							}
							if (!hor_changed_welded)
							{
								prevArg = origthickness;
							}
						}
					}
					// If no Horizontal bar has been specified,
					// then split the remaining area evenly between them...
					val_change_back = true;
					{
						var forEnd = Information.UBound(Hor_off_arr, 1);
						for (i = 1; i <= forEnd; i++)
						{
							if (Hor_off_arr[i])
							{
								val_change_back = false;
								break;
							}
						}
					}
					if (val_change_back)
					{
						if (JoineryI.NumberHighReference == WideHighReference.Daylight_Opening)
						{
							// The horizontal unit split subtracts the list total of horizontal
							// bars, not a TotalBarWidths figure.
							t = (NEGDO_height - Lower_Horizontal_Bar_Constraint) / oGlass.Questions["Number High"].CurrentFloatValue;
						}
						else
						{
							t = (NEGDO_height - Lower_Horizontal_Bar_Constraint) / (oGlass.Questions["Number High"].CurrentFloatValue + 1);
						}
						// The horizontal first coordinate is daylight start plus t plus half the
						// first bar. Later ones add t and half of each neighbouring bar, read from
						// Horizontal_arr in its possibly reversed order, stopping one before the
						// last flag index.
						oGlass.Questions["Horizontal Specify 1"].CurrentFloatValue = NEGDO_StartY + t + Horizontal_arr[0] / 2;
						{
							var forEnd = Information.UBound(Hor_off_arr, 1) - 1;
							for (i = 2; i <= forEnd; i++)
							{
								oGlass.Questions["Horizontal Specify " + Conversions.ToString(i)].CurrentFloatValue = oGlass.Questions["Horizontal Specify " + Conversions.ToString(i - 1)].CurrentFloatValue + t + Horizontal_arr[i - 2] / 2 + Horizontal_arr[i - 1] / 2;
							}
						}
					}
					break;
			}
			// -----------------------------------------------------------
			// Cleanup presentation of QNA.
			// -----------------------------------------------------------
			{
				// This closing step runs only when no reset returned early. Each flag array is
				// written back to its Changed questions as "True" or "False", so presets and the
				// edited question load as fixed on the next call.
				var forEnd = Information.UBound(Vert_off_arr, 1);
				for (i = 1; i <= forEnd; i++)
				{
					if (!(oGlass.Questions["Vertical Changed " + Conversions.ToString(i)] is null))
					{
						oGlass.Questions["Vertical Changed " + Conversions.ToString(i)].CurrentStringValue = Vert_off_arr[i].ToString();
					}
				}
			}
			{
				// Lower vertical flags are written back only up to my_Lower_Vert_quest_count;
				// missing questions are skipped.
				var forEnd = Information.UBound(Lower_Vert_off_arr, 1);
				for (i = 1; i <= forEnd; i++)
				{
					if (!(oGlass.Questions["Lower Vertical Changed " + Conversions.ToString(i)] is null))
					{
						oGlass.Questions["Lower Vertical Changed " + Conversions.ToString(i)].CurrentStringValue = Lower_Vert_off_arr[i].ToString();
					}
				}
			}
			{
				// Horizontal flags, including those set by presets and the Frank adjustment, are
				// written back the same way.
				var forEnd = Information.UBound(Hor_off_arr, 1);
				for (i = 1; i <= forEnd; i++)
				{
					if (!(oGlass.Questions["Horizontal Changed " + Conversions.ToString(i)] is null))
					{
						oGlass.Questions["Horizontal Changed " + Conversions.ToString(i)].CurrentStringValue = Hor_off_arr[i].ToString();
					}
				}
			}
		}
	}
}
