/*
 * Works out which answers stay visible on a glass pane's grille questions and moves current
 * answers onto permitted values. The first pass, run once for width and once for height, splits
 * the daylight opening size by each candidate division count and finds the lowest count whose
 * openings fall below a minimum distance. It also finds the highest count whose openings exceed a
 * maximum distance. Later passes apply ladder counts, Prairie, New England and Empress layouts,
 * the perimeter option and upper-sash presets. Shared fields (JoineryI, window, glass, Grilleapp)
 * supply the settings and the list of panes.
 */
using System;
using Microsoft.VisualBasic;
using ZALDETIA;
using TormeVex;

namespace WeltaRia.GrillePattern
{
	public partial class GP5 : clsGrillePattern
	{
		private void SetAnswerVisibility(Glass oGlass) 
		{			
			int divisionsHigh = 0;
			int divisionsWide = 0;
			int divisions = 0;
			float barSpacing = 0;
			float minNumberHigh = 0;
			float minNumberWide = 0;
			float doSize = 0;
			float dItem = 0;
			Question q = null;
			Question horiz = null;
			Question vert = null;
			AnswerList answers;
			Answer lastVisible = null;
			string whose;
			int index;
			int count;
			int lCount;
			float Hheight;
			float Wwidth;
						
			// Fills divisionsWide and divisionsHigh, which are read only by the check-rail loops
			// near the end.
			GetDivisionWideHigh(oGlass, ref divisionsWide, ref divisionsHigh, false, ref divisions);
						
			// Pass 0 handles Number Wide and pass 1 handles Number High; horiz and vert swap roles
			// so each pass reads the bars that run across the counted direction.
			for (int direction=0; direction<=1; direction++) 
			{
				if (direction==0) 
				{
					q = oGlass.Questions["Number Wide"];
					q = oGlass.Questions["Number Wide"];
					horiz = oGlass.Questions["Horizontal Bars"];
					vert = oGlass.Questions["Vertical Bars"];
					// Sets doSize to the length that the division loop below splits.
					GetDOWidth(oGlass, window, ref dItem, ref doSize, ref JoineryI);
				} 
				else 
				{
					q = oGlass.Questions["Number High"];
					q = oGlass.Questions["Number High"];
					horiz = oGlass.Questions["Vertical Bars"];
					vert = oGlass.Questions["Horizontal Bars"];
					if (JoineryI.MinGrilleBarSpacing > 0) 
					{
						Question GBS = oGlass.Questions["Grille Bar Spacing"];
						if (!(GBS == null)) 
						{
							barSpacing = GBS.CurrentFloatValue;
							if (barSpacing < JoineryI.MinGrilleBarSpacing) 
							{
								GBS.CurrentFloatValue = JoineryI.MinGrilleBarSpacing;
							}
						}
					}
					GetDOHeight(oGlass, window, ref dItem, ref doSize, ref JoineryI);
					// Taken for Prairie with TopOnly or NewEngland ladders, or for TopOnly_Prairie
					// whatever the division type.
					if (((JoineryI.DivisionType == DivisionType.Prairie) 
						&& ((JoineryI.LadderType == LadderType.TopOnly) 
						|| (JoineryI.LadderType == LadderType.NewEngland))) 
						|| (JoineryI.LadderType == LadderType.TopOnly_Prairie)) 
					{
						// Reduces to: the spacing question is visible, or all daylight openings
						// are the same.
						if ((oGlass.Questions["Grille Bar Spacing"].Visible) 
							|| ((oGlass.Questions["Grille Bar Spacing"].Visible) 
							&& (JoineryI.AllDOsSame)) 
							|| ((!(oGlass.Questions["Grille Bar Spacing"].Visible )) 
							&& (JoineryI.AllDOsSame))) 
						{
							// Replaces the measured height with a length built from the bar
							// spacing, minus the offset that the start and end point setting
							// implies; an unmatched setting leaves doSize unchanged.
							switch (JoineryI.Prairie_Craftsman_StartEndPoint)
							{
								case GP5.Prairie_Craftsman_StartEndPoints.OutsideUnit_CenterOfBar:
									// Subtracts the gap between the frame's bottom edge (StartY +
									// Height) and the daylight opening's bottom edge, then half a
									// bar.
									doSize = oGlass.Questions["Grille Bar Spacing"].CurrentFloatValue - ((window.StartY + window.Height) - oGlass.DOStartY - oGlass.DOHeight) - Grilleapp.BarThickness / 2;
									break;
								case GP5.Prairie_Craftsman_StartEndPoints.DaylightOpening_DaylightOpening:
									doSize = oGlass.Questions["Grille Bar Spacing"].CurrentFloatValue;
									break;
								case GP5.Prairie_Craftsman_StartEndPoints.DaylightOpening_CenterOfBar:
									doSize = oGlass.Questions["Grille Bar Spacing"].CurrentFloatValue - Grilleapp.BarThickness / 2;
									break;
								case GP5.Prairie_Craftsman_StartEndPoints.ActualGlass_CenterOfBar:
									doSize = oGlass.Questions["Grille Bar Spacing"].CurrentFloatValue - (oGlass.Height - oGlass.DOHeight) / 2 - Grilleapp.BarThickness / 2;
									break;
								case GP5.Prairie_Craftsman_StartEndPoints.ActualGlass_DaylightOpening:
									doSize = oGlass.Questions["Grille Bar Spacing"].CurrentFloatValue - (oGlass.Height - oGlass.DOHeight) / 2;
									break;
								case GP5.Prairie_Craftsman_StartEndPoints.DaylightOpening_TopOfBar:
									doSize = oGlass.Questions["Grille Bar Spacing"].CurrentFloatValue - Grilleapp.BarThickness;
									break;
							}
						}
					}
				}
				// Priority runs from lowest to highest: the global minimum, then MinDLODistance if
				// set, then MinGrilleBarSpacing when a nonzero entered spacing is below the global
				// minimum.
				float minDistance = Grilleapp.MinDistance;
				if (JoineryI.MinDLODistance > 0) 
				{
					minDistance = JoineryI.MinDLODistance;
				}
				if (((barSpacing > 0) 
					&& (barSpacing < Grilleapp.MinDistance)) 
					&& (JoineryI.MinGrilleBarSpacing > 0)) 
				{
					minDistance = JoineryI.MinGrilleBarSpacing;
				}
				float maxDistance = JoineryI.MaxDLODistance;
				answers = q.Answers;
				int min = 99;
				int max = -99;
				// For each count n, n openings share doSize less n−1 bar widths. For example,
				// doSize 30 and bar 1 give (30−2)/3 ≈ 9.33 at n=3. min ends as the smallest n
				// below minDistance, and max as the largest n above maxDistance.
				for (index=1; (index <= answers.Count); index++) 
				{
					float DOLength = 0;
					DOLength = ((doSize - (Grilleapp.BarThickness * (index - 1))) / index);
					// Prairie: leave room for the corner DLO at both ends
					if ((JoineryI.DivisionType ==DivisionType.Prairie) 
						&& (JoineryI.ValidateCorner) 
						&& (!(oGlass.Questions["Corner DLO"] == null))) 
					{
						if (oGlass.Questions["Corner DLO"].CurrentFloatValue > 0) 
						{
							// With a corner DLO of 2, doSize 30, bar 1 and n=3, this gives
							// (30−4−2)/3 = 8.
							DOLength = ((doSize - (oGlass.Questions["Corner DLO"].CurrentFloatValue * 2) 
								- (Grilleapp.BarThickness * (index - 1))) / index);
						}
						else 
						{
							// A corner DLO of zero or less falls back to the joinery's
							// Prairie_Craftsman_Size for both ends.
							DOLength = ((doSize - (JoineryI.Prairie_Craftsman_Size * 2) 
								- (Grilleapp.BarThickness * (index - 1))) / index);
						}
					}
					if (DOLength < minDistance) 
					{
						min = Math.Min(index, min);
					}
					if (((maxDistance > 0) 
						&& (DOLength > maxDistance))) 
					{
						max = Math.Max(index, max);
					}
				}
				// For Prairie ladders, min is set from the bar layout instead of from the
				// distances. It is 4 when a visible "Centered" horizontal answer exists, 3 if the
				// vertical value has no "&", and 2 if it is "None". A vertical value of "Centered"
				// then forces 3.
				if (((JoineryI.LadderType == LadderType.Ladder) 
					&& (JoineryI.DivisionType == DivisionType.Prairie))) 
				{
					if (((horiz.Visible) 
						&& (!(horiz.Answers["Centered"] == null)) 
						&& (horiz.Answers["Centered"].Visible))) 
					{
						min = 4;
						if ((Strings.InStr(vert.CurrentAnswer.StringValue, "&") == 0)) 
						{
							min = (min - 1);
							if ((vert.CurrentStringValue == "None")) 
							{
								min = 2;
							}
						}
					}
					if (((vert.Visible) 
						&& (vert.CurrentAnswer.StringValue == "Centered"))) 
					{
						min = 3;
					}
				}
				// With a Number_Of_Bars reference the limit drops by one, for example from 4 to 3.
				if ((direction==0)) 
				{
					if ((JoineryI.NumberWideReference == WideHighReference.Number_Of_Bars)) 
					{
						min = (min - 1);
					}
					minNumberWide = min;
				} 
				else 
				{
					// TopOnly ladders raise the height limit by one and keep it at 3 or more, so a
					// computed 1 becomes 3.
					if ((JoineryI.LadderType == LadderType.TopOnly)) 
					{
						min = (min + 1);
						min = Math.Max(min, 3);
					}
					if ((JoineryI.NumberHighReference == WideHighReference.Number_Of_Bars)) 
					{
						min = (min - 1);
					}
					minNumberHigh = min;
				}
				// Looks answers up by their string key from "0" to Count; the null check skips
				// keys that have no answer.
				for (index=0; (index <= answers.Count); index++) 
				{
					Answer oA = null;
					oA = answers[index.ToString()];
					if (!(oA == null)) 
					{
						oA.Visible = false;
						if (oA.FloatValue < min) 
						{
							oA.Visible = true;
						}
						// If the current answer has just been hidden for reaching min, the current
						// answer moves to key min−1.
						if (((!(oA.Visible == true)) 
									&& (q.CurrentFloatValue == oA.FloatValue) 
									&& (oA.FloatValue >= min))) 
						{
							q.CurrentAnswer = q.Answers[((min - 1).ToString())];
						}
						if (((oA.Visible == true) 
									&& (oA.FloatValue <= max))) 
						{
							oA.Visible = false;
						}
					}
				}
				// Runs once per direction, after that direction's visibility is final.
				ValidateCurrentAnswer(oGlass, q);
			}
			// With a Daylight_Opening reference, the answer "0" is always hidden.
			if (((JoineryI.NumberWideReference == WideHighReference.Daylight_Opening) 
						&& ((oGlass.Questions["Number Wide"].Answers[0.ToString()]) != null))) 
			{
				oGlass.Questions["Number Wide"].Answers[0.ToString()].Visible = false;
			}
			if (((JoineryI.NumberHighReference == WideHighReference.Daylight_Opening) 
						&& ((oGlass.Questions["Number High"].Answers[0.ToString()]) != null))) 
			{
				oGlass.Questions["Number High"].Answers[0.ToString()].Visible = false;
			}
			lCount = (int)Math.Round(oGlass.Questions["Ladder Count"].CurrentFloatValue);
			for (int direction=0; (direction <= 1); direction++) 
			{
				if ((direction==0)) 
				{
					q = oGlass.Questions["Number Wide"];
					whose = "Vertical";
				} 
				else 
				{
					q = oGlass.Questions["Number High"];
					whose = "Horizontal";
				}
				answers = q.Answers;
				// Hides the counts too small for the ladder layout. A value containing "&" needs
				// both sides, so with lCount 2 it hides "0" to "4" (count 5); "None" hides only
				// "0"; any other value hides up to lCount.
				if ((Strings.InStr(oGlass.Questions[(whose + " Bars")].CurrentStringValue, "&") > 0)) 
				{
					count = ((lCount * 2) + 1);
				} 
				else if ((oGlass.Questions[(whose + " Bars")].CurrentStringValue == "None")) 
				{
					count = 1;
				} 
				else 
				{
					count = (lCount + 1);
				}
				// On a New England sash with two panes where neither overlaps the other
				// vertically, only "0" is hidden for height.
				if ((JoineryI.LadderType == LadderType.NewEngland) 
					&& (whose == "Horizontal") 
					&& (glass.Count == 2) 
					&& ((glass[0].DOStartY > (glass[1].DOStartY + glass[1].DOHeight)) 
					|| (glass[1].DOStartY > (glass[0].DOStartY + glass[0].DOHeight)))) 
				{
					count = 1;
				}
				// A Number_Of_Bars reference hides one fewer low value, so a count of 5 becomes 4.
				if (((direction==0) && (JoineryI.NumberWideReference == WideHighReference.Number_Of_Bars)) 
					|| ((direction==1) && (JoineryI.NumberHighReference == WideHighReference.Number_Of_Bars))) 
				{
					count = (count - 1);
				}
				for (index=0; (index <= (count - 1)); index++) 
				{
					if ((!(answers[index.ToString()] == null))) 
					{
						answers[index.ToString()].Visible = false;
						// A current answer among the hidden values jumps to the answer keyed by
						// count, the first value not hidden.
						if ((q.CurrentFloatValue == index)) 
						{
							q.CurrentAnswer = q.Answers[count.ToString()];
						}
					}
				}
			}
			// Only Prairie with ladder types other than TopOnly and NewEngland is handled here.
			// When one bar direction is "None", the other count is pinned to a single value.
			switch (JoineryI.DivisionType)
			{
				case DivisionType.Prairie :
					switch (JoineryI.LadderType)
					{
						case LadderType.TopOnly: 
							break;
						case LadderType.NewEngland:
							break;
						default :
							if ((oGlass.Questions["Horizontal Bars"].CurrentStringValue == "None")) 
							{
								string vertValue = oGlass.Questions["Vertical Bars"].CurrentStringValue;
								if ((vertValue == "Centered")) 
								{
									lCount = 2;
								} 
								else 
								{
									// Left and right ladder counts plus one; for example 1 + 1 + 1
									// = 3.
									lCount = ((int)Math.Round(oGlass.Questions["Ladder Count Left"].CurrentFloatValue + oGlass.Questions["Ladder Count Right"].CurrentFloatValue) + 1);
								}
								if ((lCount > 0)) 
								{
									foreach (Answer A in oGlass.Questions["Number Wide"].Answers) 
									{
										// Answers other than lCount are hidden, but the matching
										// answer keeps whatever visibility earlier steps gave it
										// and is made current.
										if ((A.FloatValue != lCount)) 
										{
											A.Visible = false;
										} 
										else 
										{
											oGlass.Questions["Number Wide"].CurrentAnswer = A;
										}
									}
								}
							}
							if ((oGlass.Questions["Vertical Bars"].CurrentStringValue == "None")) 
							{
								string horizValue = oGlass.Questions["Horizontal Bars"].CurrentStringValue;
								if ((horizValue == "Centered")) 
								{
									lCount = 2;
								} 
								else 
								{
									lCount = ((int)Math.Round(oGlass.Questions["Ladder Count Head"].CurrentFloatValue + oGlass.Questions["Ladder Count Sill"].CurrentFloatValue) + 1);
								}
								switch (JoineryI.LadderType)
								{
									case LadderType.UpperSashPrairie :
										// UpperSashPrairie adds one more to the height count.
										lCount = (lCount + 1);
										break;
								}
								if ((lCount > 0)) 
								{
									foreach (Answer A in oGlass.Questions["Number High"].Answers) 
									{
										if ((A.FloatValue != lCount)) 
										{
											A.Visible = false;
										} 
										else 
										{
											// Unlike the width case, the matching height answer is
											// made visible again as well as current.
											A.Visible = true;
											oGlass.Questions["Number High"].CurrentAnswer = A;
										}
									}
								}
							}
							break;
					}
					break;
			}
			// For New England, Lower Number Wide shows the same values as Number Wide. The
			// counterparts of the first and last visible Number Wide answers are then hidden,
			// matched through BackendName.
			if (((JoineryI.LadderType == LadderType.NewEngland) 
				&& (!(oGlass.Questions["Lower Number Wide"] == null)))) 
			{
				oGlass.Questions["Lower Number Wide"].HideAllAnswers();
				foreach (Answer A in oGlass.Questions["Number Wide"].Answers) 
				{
					if (((A.Visible == true) 
								&& (!(oGlass.Questions["Lower Number Wide"].Answers[A.BackendName] == null)))) 
					{
						oGlass.Questions["Lower Number Wide"].Answers[A.BackendName].Visible = true;
					}
				}
				bool match = false;
				// Walks Number Wide by position; match makes sure only the first visible answer is
				// treated.
				for (index=0; (index <= (oGlass.Questions["Number Wide"].Answers.Count - 1)); index++) 
				{
					if (((match==false) 
						&& ((oGlass.Questions["Number Wide"].Answers[index].Visible == true) 
						&& (!(oGlass.Questions["Lower Number Wide"].Answers[oGlass.Questions["Number Wide"].Answers[index].BackendName] == null))))) 
					{
						oGlass.Questions["Lower Number Wide"].Answers[oGlass.Questions["Number Wide"].Answers[index].BackendName].Visible = false;
						match = true;
					}
					if ((oGlass.Questions["Number Wide"].Answers[index].Visible == true)) 
					{
						lastVisible = oGlass.Questions["Number Wide"].Answers[index];
					}
				}
				if (((lastVisible) != null) 
						&& ((lastVisible.Visible == true) 
							&& (!(oGlass.Questions["Lower Number Wide"].Answers[lastVisible.BackendName] == null)))) 
				{
					oGlass.Questions["Lower Number Wide"].Answers[lastVisible.BackendName].Visible = false;
				}
			}
			// −1 means no limit, so each of the filters below runs only when its value is 0 or
			// greater.
			int minWide = -1;
			int maxWide = -1;
			int minHigh = -1;
			int maxHigh = -1;
			GetCompanyMinMaximums(oGlass, minWide, maxWide, minHigh, maxHigh);
			// Answers below minWide or above maxWide are hidden; nothing is made visible again
			// here.
			if ((minWide >= 0)) 
			{
				foreach (Answer A in oGlass.Questions["Number Wide"].Answers) 
				{
					if ((A.FloatValue < minWide)) 
					{
						A.Visible = false;
					}
				}
			}
			if ((maxWide >= 0)) 
			{
				foreach (Answer A in oGlass.Questions["Number Wide"].Answers) 
				{
					if ((A.FloatValue > maxWide)) 
					{
						A.Visible = false;
					}
				}
			}
			if ((minHigh >= 0)) 
			{
				foreach (Answer A in oGlass.Questions["Number High"].Answers) 
				{
					if ((A.FloatValue < minHigh)) 
					{
						A.Visible = false;
					}
				}
			}
			if ((maxHigh >= 0)) 
			{
				foreach (Answer A in oGlass.Questions["Number High"].Answers) 
				{
					if ((A.FloatValue > maxHigh)) 
					{
						A.Visible = false;
					}
				}
			}
			// Empress layouts fill the Ladder Count questions from minNumberHigh and
			// minNumberWide, then rebuild Number Wide and Number High from them.
			if (JoineryI.LadderType == LadderType.Empress) 
			{
				string horizB = oGlass.Questions["Horizontal Bars"].CurrentStringValue;
				// minNumberHigh is a float, so this division is not truncated. With 5 the result
				// is 1.5, which is then rounded with the Up direction.
				Hheight = (minNumberHigh - 2) / 2;
				Hheight = GeneralMath.Round(Hheight, 0, GeneralMath.RoundDirection.Up);
				// When no ladder fits on each side, "Top & Bottom" is hidden and the current
				// answer rechecked. The count is then worked out as (min−1)/2.
				if ((Hheight == 0) 
					&& (!(oGlass.Questions["Horizontal Bars"].Answers["Top & Bottom"] == null))) 
				{
					oGlass.Questions["Horizontal Bars"].Answers["Top & Bottom"].Visible = false;
					ValidateCurrentAnswer(oGlass, oGlass.Questions["Horizontal Bars"]);
					Hheight = (minNumberHigh - 1) / 2;
				}
				if ((horizB == "Top & Bottom")) 
				{
					for (int side=0; (side <= 1); side++) 
					{
						if ((side==0)) 
						{
							q = oGlass.Questions["Ladder Count Head"];
						}
						if ((side==1)) 
						{
							q = oGlass.Questions["Ladder Count Sill"];
						}
						// Shows ladder counts 1 to Hheight; the catch stops at the first index
						// that the answer list cannot supply.
						q.Answers.HideAllAnswers();
						for (index = 1; index <= (int)Math.Round(Hheight); index++) 
						{
							try 
							{
								q.Answers[index].Visible = true;
							} 
							catch (Exception) 
							{
								break;
							}
						}
						if (!(q.CurrentAnswer.Visible)) 
						{
							for (index = 1; index <= (int)Math.Round(Hheight); index++) 
							{
								try 
								{
									q.Answers[index].Visible = true;
								} 
								catch (Exception) 
								{
									break;
								}
							}
							index = 0;
							// Picks the first visible answer by position if the current ladder
							// count is hidden; the loop ends once one is chosen or the list runs
							// out.
							while ((!(q.CurrentAnswer.Visible) 
										&& (index < q.Answers.Count))) 
							{
								if ((q.Answers[index].Visible == true)) 
								{
									q.CurrentAnswer = q.Answers[index];
								}
								index = (index + 1);
							}
						}
					}
				} 
				else 
				{
					// With one side only, that side gets the full min−2 ladders. A value
					// containing "Top" (case-sensitive) selects the head, and anything else the
					// sill.
					Hheight = (minNumberHigh - 2);
					if ((Strings.InStr(horizB, "Top", Microsoft.VisualBasic.CompareMethod.Binary) > 0)) 
					{
						q = oGlass.Questions["Ladder Count Head"];
					} 
					else 
					{
						q = oGlass.Questions["Ladder Count Sill"];
					}
					q.Answers.HideAllAnswers();
					for (index = 1; index <= (int)Math.Round(Hheight); index++) 
					{
						try 
						{
							q.Answers[index].Visible = true;
						} 
						catch (Exception) 
						{
							break;
						}
					}
				}
				Wwidth = (minNumberWide - 2) / 2;
				Wwidth = GeneralMath.Round(Wwidth, 0, GeneralMath.RoundDirection.Up);
				// Here "Left & Right" is looked up without a null check, unlike "Top & Bottom"
				// above.
				if ((Wwidth == 0)) 
				{
					oGlass.Questions["Vertical Bars"].Answers["Left & Right"].Visible = false;
					ValidateCurrentAnswer(oGlass, oGlass.Questions["Vertical Bars"]);
					Wwidth = (minNumberWide - 1) / 2;
				}
				string vertB = oGlass.Questions["Vertical Bars"].CurrentStringValue;
				if ((vertB == "Left & Right")) 
				{
					for (int side=0; (side <= 1); side++) 
					{
						if ((side==0)) 
						{
							q = oGlass.Questions["Ladder Count Left"];
						}
						if ((side==1)) 
						{
							q = oGlass.Questions["Ladder Count Right"];
						}
						q.Answers.HideAllAnswers();
						for (index = 1; index <= (int)Math.Round(Wwidth); index++) 
						{
							try 
							{
								q.Answers[index].Visible = true;
							} 
							catch (Exception) 
							{
								break;
							}
						}
					}
				} 
				else 
				{
					Wwidth = (minNumberWide - 2);
					// A value containing "Right" (case-sensitive) selects the right side, and
					// anything else the left.
					if ((Strings.InStr(vertB, "Right", Microsoft.VisualBasic.CompareMethod.Binary) > 0)) 
					{
						q = oGlass.Questions["Ladder Count Right"];
					} 
					else 
					{
						q = oGlass.Questions["Ladder Count Left"];
					}
					q.Answers.HideAllAnswers();
					for (index = 1; index <= (int)Math.Round(Wwidth); index++) 
					{
						try 
						{
							q.Answers[index].Visible = true;
						} 
						catch (Exception) 
						{
							break;
						}
					}
				}
				// The totals are ladders on both sides plus one, for example 2 + 1 + 1 = 4, and
				// become the current Number Wide and Number High.
				int numberWide = (int)Math.Round(oGlass.Questions["Ladder Count Left"].CurrentFloatValue + oGlass.Questions["Ladder Count Right"].CurrentFloatValue + 1);
				int numberHigh = (int)Math.Round(oGlass.Questions["Ladder Count Sill"].CurrentFloatValue + oGlass.Questions["Ladder Count Head"].CurrentFloatValue + 1);
				oGlass.Questions["Number Wide"].CurrentAnswer = oGlass.Questions["Number Wide"].Answers[numberWide.ToString()];
				oGlass.Questions["Number High"].CurrentAnswer = oGlass.Questions["Number High"].Answers[numberHigh.ToString()];
			}
			// "Typical Perimeter" is shown exactly when the joinery allows perimeter layouts.
			if (JoineryI.PerimeterValid) 
			{
				oGlass.Questions["Grille Division Type"].Answers["Typical Perimeter"].Visible = true;
			} 
			else 
			{
				oGlass.Questions["Grille Division Type"].Answers["Typical Perimeter"].Visible = false;
			}
			// The ladder type here is not Empress, so q still holds the Number High question from
			// the second direction loop. Its display name picks the preset, tested without regard
			// to case in the order Lower, Upper, Left, Right, Center.
			if ((JoineryI.LadderType == LadderType.UpperSashPrairie) 
				&& (oGlass.Questions["Grille Division Type"].CurrentStringValue == "Typical Perimeter")) 
			{
				if ((Strings.InStr(q.DisplayName, "Lower", Microsoft.VisualBasic.CompareMethod.Text) > 0)) 
				{
					oGlass.Questions["Vertical Bars"].CurrentAnswer = oGlass.Questions["Vertical Bars"].Answers["Left & Right"];
					oGlass.Questions["Horizontal Bars"].CurrentAnswer = oGlass.Questions["Horizontal Bars"].Answers["Bottom Only"];
				} 
				else if ((Strings.InStr(q.DisplayName, "Upper", Microsoft.VisualBasic.CompareMethod.Text) > 0)) 
				{
					oGlass.Questions["Vertical Bars"].CurrentAnswer = oGlass.Questions["Vertical Bars"].Answers["Left & Right"];
					oGlass.Questions["Horizontal Bars"].CurrentAnswer = oGlass.Questions["Horizontal Bars"].Answers["Top Only"];
				} 
				else if ((Strings.InStr(q.DisplayName, "Left", Microsoft.VisualBasic.CompareMethod.Text) > 0)) 
				{
					oGlass.Questions["Vertical Bars"].CurrentAnswer = oGlass.Questions["Vertical Bars"].Answers["Left Only"];
					oGlass.Questions["Horizontal Bars"].CurrentAnswer = oGlass.Questions["Horizontal Bars"].Answers["Top & Bottom"];
				} 
				else if ((Strings.InStr(q.DisplayName, "Right", Microsoft.VisualBasic.CompareMethod.Text) > 0)) 
				{
					oGlass.Questions["Vertical Bars"].CurrentAnswer = oGlass.Questions["Vertical Bars"].Answers["Right Only"];
					oGlass.Questions["Horizontal Bars"].CurrentAnswer = oGlass.Questions["Horizontal Bars"].Answers["Top & Bottom"];
				} 
				else if ((Strings.InStr(q.DisplayName, "Center", Microsoft.VisualBasic.CompareMethod.Text) > 0)) 
				{
					oGlass.Questions["Vertical Bars"].CurrentAnswer = oGlass.Questions["Vertical Bars"].Answers["None"];
					oGlass.Questions["Horizontal Bars"].CurrentAnswer = oGlass.Questions["Horizontal Bars"].Answers["Top & Bottom"];
				} 
				else 
				{
					oGlass.Questions["Vertical Bars"].CurrentAnswer = oGlass.Questions["Vertical Bars"].Answers["Left & Right"];
					oGlass.Questions["Horizontal Bars"].CurrentAnswer = oGlass.Questions["Horizontal Bars"].Answers["Top & Bottom"];
				}
			}
			// Rechecks every current answer after the visibility changes above.
			ValidateCurrentAnswers(oGlass);
			// For per-bar check rails, every applied-bar question from 1 to divisions−1 in each
			// direction gets all its answers shown again and its current answer rechecked.
			if ((JoineryI.CraftsmanCheckRail && 
				(JoineryI.CheckRailSetup == CheckRailSetups.SelectperBar))) 
			{
				// index steps by one each pass, so every applied-bar position is refreshed.
				for (index = 1; index < divisionsHigh; index = (index + 1)) 
				{
					if (!(oGlass.Questions["Horizontal Applied " + index] == null)) 
					{
						q = oGlass.Questions["Horizontal Applied " + index];
						if (!(q == null)) 
						{
							q.ShowAllAnswers();
							ValidateCurrentAnswer(oGlass, q);
						}
					}
				}
				for (index = 1; index < divisionsWide; index = (index + 1)) 
				{
					if (!(oGlass.Questions["Vertical Applied " + index] == null)) 
					{
						q = oGlass.Questions["Vertical Applied " + index];
						if (!(q == null)) 
						{
							q.ShowAllAnswers();
							ValidateCurrentAnswer(oGlass, q);
						}
					}
				}
			}
			// Runs only while the last pane is processed. It hides each Number High answer on the
			// first pane that is hidden on any other pane, then rechecks the current pane's Number
			// High.
			if ((JoineryI.AllDOsSame 
				&& (glass.Count > 1) 
				&& (oGlass == glass[glass.Count - 1]))) 
			{
				for (index=1; (index <= (glass.Count - 1)); index++) 
				{
					foreach (Answer A in glass[0].Questions["Number High"].Answers) 
					{
						if (((A.Visible == true) 
									&& ((!(glass[index].Questions["Number High"].Answers[A.BackendName] == null)) 
									&& ((glass[index].Questions["Number High"].Answers[A.BackendName].Visible == false))))) 
						{
							A.Visible = false;
						}
					}
				}
				ValidateCurrentAnswer(oGlass, oGlass.Questions["Number High"]);
			}
		}
	}
}
