/*
 * Sets sunburst grille rules as part of the partial GP11 class, built on clsGrillePattern.
 * GetFENMEROGlassShape and GetJoineryType each work out an effective shape: when the visible
 * "Lower Rectangle Pattern" answer is exactly "No", they map each overlay shape to a base shape.
 * SetSunburstStandards chooses spoke counts from that shape and the window size. GetJoineryType
 * fills a JoineryInfo and relabels and locks questions on every glass. It then calls
 * SetSpringlineBarSettings, StandardSpokeAngles and SetRadiusSpokeSettings in that order. The
 * GetQuestionCurrentBackEndValue overloads all end in the Question overload, which reads the
 * backend name of the current answer.
 */
namespace WeltaRia.GrillePattern
{
	using System;
	using System.Diagnostics;
	using System.Runtime.InteropServices;
	using TormeVex;
	using Microsoft.VisualBasic;
	using static Microsoft.VisualBasic.CompilerServices.Operators;
	using Microsoft.VisualBasic.CompilerServices;
	public partial class GP11 : clsGrillePattern
	{

	   #region " Private Functions "
		/// <summary>
		/// Returns the straight-line distance between two points, the square root of dx² + dy²; for
		/// (0,0) and (3,4) it returns 5.
		/// </summary>
		private float CalcLength(float sx1, float sy1, float sx2, float sy2)
			{
				return (float)Math.Sqrt(Math.Pow((double)(sx1 - sx2), 2.0) + Math.Pow((double)(sy1 - sy2), 2.0));
			} // End Function CalcLength
			
			/// <summary>
			/// Writes the slope dM and intercept dB of the line through two points, so that y =
			/// dM·x + dB.
			/// </summary>
			private void Calculate_m_b(float sStartx, float sStarty, float sEndX, float sEndY, ref double dM, ref double dB)
			{
				try
				{
					// Both operands are float, so equal x values give an infinite or NaN slope
					// rather than an exception; Calculate_Perpendicular_Distance tests for
					// near-vertical lines before calling here.
					dM = (sStarty - sEndY) / (sStartx - sEndX);
					dB = sStarty - dM * sStartx;
				} // End Try
				catch (Exception Exp)
				{
					// Any exception is recorded in the VB project error state and then cleared, so
					// it is swallowed and dM and dB keep the values they had on entry.
					ProjectData.SetProjectError(Exp);
					Exception err = Exp;
					ProjectData.ClearProjectError();
				} // End Catch
			} // End Sub Calculate_m_b	
			   
			/// <summary>
			/// Returns the distance from the point (sX, sY) to the infinite line through the two
			/// end points, not to the segment between them.
			/// </summary>
			private double Calculate_Perpendicular_Distance(double dLineStartX, double dLineStartY, double dLineEndX, double dLineEndY, double sX, double sY)
			{
				double dB = default(double), Distance;
				double dM = default(double);

				// Lines whose end x values differ by less than 0.001 count as vertical, and the
				// distance is just the horizontal gap; this avoids a slope with a near-zero
				// divisor.
				if (Math.Abs(dLineStartX - dLineEndX) < 0.001)
				{
					Distance = Math.Abs(sX - dLineStartX);
				} // End If
				else
				{
					// The end points go through Convert.ToSingle, so the slope and intercept carry
					// only float precision even though the rest is double.
					Calculate_m_b(Convert.ToSingle(dLineStartX), Convert.ToSingle(dLineStartY), Convert.ToSingle(dLineEndX), Convert.ToSingle(dLineEndY), ref dM, ref dB);
					// Applies |y − m·x − b| / √(m² + 1). Example: for the line from (0,0) to
					// (4,4), m = 1 and b = 0, so the point (0,2) gives 2 / √2 ≈ 1.414.
					Distance = Math.Abs(sY - dM * sX - dB) / Math.Sqrt(Math.Pow(dM, 2.0) + 1.0);
				} // End else
				return Distance;
			}
			private object CustomerSpecificQuestionChangeLogic(Question changedquestion, Question origquestion)
			{
			    // Always returns null, the default of object.
			    object functionReturnValue = default;

			    return functionReturnValue;
			}
			#region "Custom Method(s) specific to this application that will not be called from outside this module"
			/// <summary>
			/// NumberWide and NumberHigh always come back as −1, and NumberOfRadiusBars is −1 for
			/// any shape not listed. The method also limits which "Number of Spokes" answers the
			/// user can see.
			/// </summary>
			private void GetCompanyMaximums(Glass oGlass, ref int NumberWide, ref int NumberHigh, ref int NumberOfRadiusBars)
			{
				NumberWide = -1;
				NumberHigh = -1;
				NumberOfRadiusBars = -1;

				switch (oGlass.GlassShape)
				{
					case WindowTypes.SunburstSemicircleOverlay:
					case WindowTypes.SunburstLeftSemicircle:
						NumberOfRadiusBars = 3;
						break;
					case WindowTypes.SunburstRightSemicircleOverlay:
						NumberOfRadiusBars = 2;
						break;
					case WindowTypes.SunburstLeftSemicircleOverlay:
						NumberOfRadiusBars = 2;
						break;
					case WindowTypes.SunburstCircle:
					case WindowTypes.RectangleSunburstOnSill:
						NumberOfRadiusBars = 3;
						break;
					case WindowTypes.SunburstLeftQuartercircleOverlay:
					case WindowTypes.SunburstRightQuartercircleOverlay:
						NumberOfRadiusBars = 0;
						break;
					case WindowTypes.SunburstExactRightTriangle:
						NumberOfRadiusBars = 1;
						break;
				}
				//find and set number of spokes visible
				Answer oA;
				// The lookup result is used without a null check, so the glass is expected to have
				// a "Number of Spokes" question.
				Question oQ = oGlass.Questions["Number of Spokes"];
				if (oQ.Visible)
				{
					// Every answer is hidden first and then only the counts allowed for the shape
					// are shown again, so a shape missing from the switch below is left with no
					// visible answers.
					oQ.HideAllAnswers();
					switch (oGlass.GlassShape)
					{
						case WindowTypes.SunburstExactRightTriangle:
						case WindowTypes.SunburstExactRightTriangle2:
							foreach (Answer oA_loopVariable in oQ.Answers)
							{
								oA = oA_loopVariable;

								// The answer's float value must equal a case exactly, so a value
								// such as 2.5 stays hidden.
								switch (Conversions.ToSingle(oA.FloatValue))
								{
									case 1:
									case 2:
									case 3:
									case 4:
									case 5:
									case 6:
									case 7:
									case 8:
										oA.Visible = true;
										break;
								}
							}

							break;
						case WindowTypes.SunburstHexagonOverlay:
						case WindowTypes.SunburstArchedHexagonOverlay:

							foreach (Answer oA_loopVariable in oQ.Answers)
							{
								oA = oA_loopVariable;


								switch (Conversions.ToSingle(oA.FloatValue))
								{

									case 1:
									case 2:
									case 3:
									case 4:
									case 5:
									case 6:
									case 7:
									case 8:
										oA.Visible = true;
										break;
								}
							}

							break;
						case WindowTypes.SunburstCircle:

							foreach (Answer oA_loopVariable in oQ.Answers)
							{
								oA = oA_loopVariable;


								switch (Conversions.ToSingle(oA.FloatValue))
								{

									case 4:
									case 6:
									case 8:
									case 12:
										oA.Visible = true;
										break;
									// The 16-spoke answer is shown only when Grilleapp.GAI is not
									// 10; the other counts do not depend on GAI.
									case 16:
										if (Grilleapp.GAI != 10)
										{
											oA.Visible = true;
										} // End If
										break;
								}
							}

							break;
						case WindowTypes.RectangleSunburstOnSill:

							foreach (Answer oA_loopVariable in oQ.Answers)
							{
								oA = oA_loopVariable;


								switch (Conversions.ToSingle(oA.FloatValue))
								{

									case 4:
									case 6:
									case 8:
									case 12:
										oA.Visible = true;
										break;
									case 16:
										if (Grilleapp.GAI != 10)
										{
											oA.Visible = true;
										} // End If
										break;
								}
							}

							break;
						case WindowTypes.SunburstLeftQuartercircleOverlay:
						case WindowTypes.SunburstRightQuartercircleOverlay:
							foreach (Answer oA_loopVariable in oQ.Answers)
							{
								oA = oA_loopVariable;

								switch (Conversions.ToSingle(oA.FloatValue))
								{
									case 1:
									case 2:
									case 3:
									case 4:
									case 5:
									case 6:
									case 7:
									case 8:
										oA.Visible = true;
										break;
								}
							}

							break;
						case WindowTypes.SunburstSemicircleOverlay:
						case WindowTypes.SunburstRightSemicircleOverlay:
							foreach (Answer oA_loopVariable in oQ.Answers)
							{
								oA = oA_loopVariable;

								switch (Conversions.ToSingle(oA.FloatValue))
								{
									case 1:
									case 2:
									case 3:
									case 4:
									case 5:
									case 6:
									case 7:
									case 8:
										oA.Visible = true;
										break;
								}
							}

							break;
						case WindowTypes.SunburstLeftSemicircle:
							foreach (Answer oA_loopVariable in oQ.Answers)
							{
								oA = oA_loopVariable;

								switch (Conversions.ToSingle(oA.FloatValue))
								{
									case 1:
									case 2:
									case 3:
									case 4:
										oA.Visible = true;
										break;
								}
							}

							break;
						case WindowTypes.SunburstLeftSemicircleOverlay:
						case WindowTypes.SunburstPentagonOverlay:
						case WindowTypes.SunburstRectangleOverlay:
						case WindowTypes.SunburstTrapezoid:
						case WindowTypes.SunburstTrapezoidOverlay:
							foreach (Answer oA_loopVariable in oQ.Answers)
							{
								oA = oA_loopVariable;

								switch (Conversions.ToSingle(oA.FloatValue))
								{
									case 1:
									case 2:
									case 3:
									case 4:
										oA.Visible = true;
										break;
								}
							}

							break;
					} // End Select
					// Gets the current answer again by its backend name so that its Visible flag
					// can be checked after the changes above.
					oA = oQ.Answers[oQ.CurrentAnswer.BackendName];
					if ( ! oA.Visible)
					{
						// If the current selection was hidden, the first visible answer in
						// collection order becomes current. If none is visible, the hidden answer
						// stays selected.
						foreach (Answer oA_loopVariable in oQ.Answers)
						{
							oA = oA_loopVariable;

							if (oA.Visible)
							{
								oQ.CurrentAnswer = oA;
								break;
							} // End If
						}
					} // End If
				} // End If
			}
			/// <summary>
			/// Builds the joinery settings for the window's shape. The "No" remapping here copies
			/// the one in GetFENMEROGlassShape, but it starts from window.Shape rather than the
			/// glass shape.
			/// </summary>
			private JoineryInfo GetJoineryType(Glass oGlass)
			{
				JoineryInfo objJoineryI = new JoineryInfo();

				checked
				{
					// This starts from window.Shape. GetFENMEROGlassShape starts from the glass shape
					// instead.
					WindowTypes currWinShape = window.Shape;


					// Must adjust for stretched rectangle shape designs
					if (oGlass != null)
					{
						// When the lower rectangle question is visible and answered "No", each
						// overlay shape is treated as its base shape. This is the same mapping as
						// in GetFENMEROGlassShape, so the two lists must change together. The
						// comparison is case-sensitive, so only the exact string "No" matches.
						if (oGlass.Questions["Lower Rectangle Pattern"].Visible && Operators.CompareString(oGlass.Questions["Lower Rectangle Pattern"].CurrentStringValue, "No", false) == 0)
						{
							switch (currWinShape)
							{
								case WindowTypes.SunburstExactRightTriangle2:
									currWinShape = WindowTypes.SunburstExactRightTriangle;
									break;
								// stand. triangle
								case WindowTypes.SunburstHexagonOverlay:
									currWinShape = WindowTypes.SunburstArchedHexagonOverlay;
									break;
								// hexagon
								case WindowTypes.SunburstRightQuartercircleOverlay:
									currWinShape = WindowTypes.SunburstLeftQuartercircleOverlay;
									break;
								// right quarter circle
								case WindowTypes.SunburstRightSemicircleOverlay:
									currWinShape = WindowTypes.SunburstSemicircleOverlay;
									// standard semicircle
									break;
								case WindowTypes.SunburstTrapezoidOverlay:
									currWinShape = WindowTypes.SunburstTrapezoid;
									break;
								case WindowTypes.SunburstPentagonOverlay:
									currWinShape = WindowTypes.SunburstRectangleOverlay;
									break;
								case WindowTypes.SunburstLeftSemicircleOverlay:
									currWinShape = WindowTypes.SunburstLeftSemicircle;
									break;
							}
						}
					}

					// desc: all use regular spoke angels
					objJoineryI.SpokeAngleType = SpokeAngleType.EqualAngle;


					//desc: some winodws craete bar profiles. Making sure that they do not use Elliptical bars
					string strStringValue = "";
					// Reads the backend name of the "Bar Size" answer and returns it only while
					// the question is visible (or criteria-group locked); otherwise the result is
					// "".
					var strBarSize = GetQuestionCurrentBackEndValue(Grilleapp.Questions["Bar Size"], true, ref strStringValue);
					objJoineryI.EllipticalBarValid = true;
					// GAI 10 turns elliptical bars off, but the RectangleSunburstOnSill block
					// below sets the flag again and so overrides this.
					if (Grilleapp.GAI == 10)
					{
						objJoineryI.EllipticalBarValid = false;
					}
					if (currWinShape == WindowTypes.RectangleSunburstOnSill)
					{
						objJoineryI.EllipticalBarValid = true;
						// Matches are substring tests on the backend name. The non-short-circuit |
						// evaluates both Contains calls, and either profile size, or "5/8\" Flat",
						// makes elliptical bars invalid for this shape.
						if (strBarSize.Contains("1\" Profile") | strBarSize.Contains("3/4\" Profile"))
						{
							objJoineryI.EllipticalBarValid = false;
						}
						else if (strBarSize.Contains("5/8\" Flat"))
						{
							objJoineryI.EllipticalBarValid = false;
						}
					}
					// These shapes space their spokes by equal arc length, not equal angle. The
					// test uses the remapped shape, so a SunburstTrapezoidOverlay answered "No"
					// arrives here as SunburstTrapezoid.
					switch (currWinShape)

					{
						case WindowTypes.SunburstExactRightTriangle:
						case WindowTypes.SunburstExactRightTriangle2:
						case WindowTypes.SunburstTrapezoid:
						case WindowTypes.SunburstTrapezoidOverlay:
						case WindowTypes.RectangleSunburstOnSill:
							objJoineryI.SpokeAngleType = SpokeAngleType.EqualArchLengths;
							break;
							// some shapes need the other method of computing angles
					}
					// Now you can set the standard joinery type for this shape
					objJoineryI.SpokeJoinery = SpokeJoinery.StandardSpoke;
					// This switch uses window.WindowType, so the "No" remapping above does not
					// affect whether the lower-rectangle yes/no option is offered.
					switch (window.WindowType)
					{
						case WindowTypes.SunburstRightSemicircleOverlay:
						case WindowTypes.SunburstLeftSemicircleOverlay:
						case WindowTypes.SunburstHexagonOverlay:
						case WindowTypes.SunburstPentagonOverlay:
						case WindowTypes.SunburstExactRightTriangle2:
						case WindowTypes.SunburstTrapezoidOverlay:
						case WindowTypes.SunburstRightQuartercircleOverlay:
							// This allows one additional checkbox with a possible yes/no answer
							objJoineryI.LowerRectangleYes_NoValid = true;
							break;
					} // End Select
				

					// SetSpringlineBarSettings, called later, overwrites this value with 6.
					objJoineryI.LowerRectangleMinimumDLOLegHeight = objJoineryI.MinDLODistance;

					objJoineryI.SolidhubSettings.SolidHubValid = false;


					// This allows additional spoke divisions to be specified if an intermediate horizantal bar were  present.
					objJoineryI.CustomSpecifyValid = true;


					// When GAI is 5, a surround is added: every head, side and sill offset and
					// width, and both LightSpeed offsets, are set to 11/32 = 0.34375.
					if (Grilleapp.GAI == 5)
					{
						objJoineryI.SurroundSettings.HasSurround = true;
						objJoineryI.SurroundSettings.SurroundHeadOffsetfromDLO = 11f / 32;
						objJoineryI.SurroundSettings.SurroundSideOffsetfromDLO = objJoineryI.SurroundSettings.SurroundHeadOffsetfromDLO;
						objJoineryI.SurroundSettings.SurroundSillOffsetfromDLO = objJoineryI.SurroundSettings.SurroundHeadOffsetfromDLO;
						objJoineryI.SurroundSettings.SurroundHeadWidth = objJoineryI.SurroundSettings.SurroundHeadOffsetfromDLO;
						objJoineryI.SurroundSettings.SurroundSideWidth = objJoineryI.SurroundSettings.SurroundHeadOffsetfromDLO;
						objJoineryI.SurroundSettings.SurroundSillWidth = objJoineryI.SurroundSettings.SurroundHeadOffsetfromDLO;
						objJoineryI.LightSpeedHeightOffset = objJoineryI.SurroundSettings.SurroundHeadOffsetfromDLO;
						objJoineryI.LightSpeedWidthOffset = objJoineryI.LightSpeedHeightOffset;
					}

					// Runs over every glass in the window's glass collection, not only oGlass, so
					// each piece gets the same labels and locks.
					foreach (Glass oGGlass in glass)
					{
						oGGlass.Questions["Grille Division Type"].Answers["Typical"].DisplayName = "Standard Default Division";
						oGGlass.Questions["Grille Division Type"].Answers["Custom"].DisplayName = "Specify Division";
						oGGlass.Questions["Grille Division Type"].Answers["Custom Specify"].DisplayName = "Specify Division & Bar Placement";

						oGGlass.Questions["Hub Type"].Answers["Open Hub"].Visible = false;
						oGGlass.Questions["Hub Type"].Answers["Closed Hub"].DisplayName = "No Hub";

						string sDebugOnly = "Debug Only: ";
						Question qNumofLites;
						qNumofLites = oGGlass.Questions["Number of Lites"];
						if (qNumofLites is object)
						{
							// The Contains check keeps the "Debug Only: " prefix from being added
							// again when this runs more than once.
							if ( ! qNumofLites.DisplayName.Contains(sDebugOnly))
								qNumofLites.DisplayName = sDebugOnly + qNumofLites.DisplayName;
							// The question is locked, and its common lock is set to Unlocked.
							qNumofLites.Locked = true;
							qNumofLites.CommonLocked = CommonLock.Unlocked;
						}

						qNumofLites = oGGlass.Questions["Number of Rectangle Lites"];
						if (qNumofLites is object)
						{
							if ( ! qNumofLites.DisplayName.Contains(sDebugOnly))
								qNumofLites.DisplayName = sDebugOnly + qNumofLites.DisplayName;
							qNumofLites.Locked = true;
							qNumofLites.CommonLocked = CommonLock.Unlocked;
						}

						qNumofLites = oGGlass.Questions["Number of Radius Lites"];
						if (qNumofLites is object)
						{
							if ( ! qNumofLites.DisplayName.Contains(sDebugOnly))
								qNumofLites.DisplayName = sDebugOnly + qNumofLites.DisplayName;
							qNumofLites.Locked = true;
							qNumofLites.CommonLocked = CommonLock.Unlocked;
						}

						qNumofLites = oGGlass.Questions["Number of Spider Lites"];
						if (qNumofLites is object)
						{
							if ( ! qNumofLites.DisplayName.Contains(sDebugOnly))
								qNumofLites.DisplayName = sDebugOnly + qNumofLites.DisplayName;
							qNumofLites.Locked = true;
							qNumofLites.CommonLocked = CommonLock.Unlocked;
						}

					}
					
					// 5. Call the standard spoke angle function
					SetSpringlineBarSettings(ref objJoineryI, oGlass, window);
					// The springline settings are applied before the spoke angles are computed,
					// and the radius spoke settings come last.
					StandardSpokeAngles(oGlass, window, ref objJoineryI);
					
					// Set Radius Spoke Settings
					SetRadiusSpokeSettings(ref objJoineryI, oGlass, window);
				
					return objJoineryI;
				}
			}
			/// <summary>
			/// Returns true and fills NumSpokes (and sometimes NumWide and NumHigh) when the
			/// effective shape and size match a standard; otherwise returns false. HubType and the
			/// optional ref strings are never assigned here, so they keep the caller's values.
			/// </summary>
			private bool SetSunburstStandards(Glass oGlass, ref int NumWide, ref int NumHigh, ref int NumRadius, ref int NumSpokes, ref HubType HubType, [Optional, DefaultParameterValue("")] ref string SpokeConfig, [Optional, DefaultParameterValue("Top & Bottom")] ref string HorizontalBars, [Optional, DefaultParameterValue("")] ref string StdRadiusType, [Optional, DefaultParameterValue("")] ref string strAdditionalRectOptions)
			{

				bool IsVinyl;
				string strCH;
				string strCW;
				float wWidth;
				float wHeight;
				WindowTypes shape;
				wWidth = window.Width;
				wHeight = window.Height;
				// Uses the effective shape, which takes in the "No" remapping and the window-level
				// overrides of GetFENMEROGlassShape.
				shape = GetFENMEROGlassShape(oGlass, window);
				strCH = "";
				if (window.Dimensions["Call Height"] is object && window.Dimensions["Call Height"].CurrentAnswer is object)
				{
					strCH = window.Dimensions["Call Height"].CurrentAnswer.DisplayName;
				}
				strCW = "";
				if (window.Dimensions["Call Width"] is object && window.Dimensions["Call Width"].CurrentAnswer is object)
				{
					strCW = window.Dimensions["Call Width"].CurrentAnswer.DisplayName;
				}
				// Asks the shared custom-condition library whether the window counts as vinyl;
				// several cases below reject or require vinyl.
				IsVinyl = CallCustomConditionLibrary("IsVinyl", (Window)window);

				// ~ Sunburst ~ 
				checked
				{
					switch (shape)
					{
							#region Sunburst
						case WindowTypes.SunburstLeftSemicircle:
							{
								NumSpokes = 2;
								break;
							}
						case WindowTypes.SunburstLeftSemicircleOverlay:
							{
								// Exact float equality: for example, width 24 and height 27 give
								// 27 − 3 = 24, so a non-vinyl window gets 2 spokes and no
								// rectangle lites.
								if (wHeight - 3 == wWidth & !IsVinyl)
								{
									NumSpokes = 2;
									NumWide = 0;
									NumHigh = 0;
								}
								else
								{
									// Adjust to jelly jam
									oGlass.Questions["Lower Rectangle Pattern"].CurrentAnswer = oGlass.Questions["Lower Rectangle Pattern"].Answers["Yes"];
									return false;
								}

								break;
							}
						case WindowTypes.SunburstExactRightTriangle2:
							{
								// Heights of up to 18 inclusive get 5 spokes; taller windows have
								// no standard.
								if (wHeight <= 18f)
								{
									NumSpokes = 5;
									NumWide = 0;
									NumHigh = 0;
								}
								else
								{
									return false;
								}


								break;
							}
						case WindowTypes.SunburstCircle:
							{
								if (IsVinyl)
								{
									return false;
								}
								NumSpokes = 8;
								break;
							}
						case WindowTypes.SunburstSemicircleOverlay:
							{
								NumSpokes = 3;
								break;
							}
						case WindowTypes.SunburstRightSemicircleOverlay:
							{
								// Requires a width of exactly twice (height − 3) on a non-vinyl
								// window; for example, height 15 and width 24 qualify.
								if ((wHeight - 3f) * 2f == wWidth & !IsVinyl)
								{
									NumSpokes = 3;
									NumWide = 0;
									NumHigh = 0;

								}
								else
								{
									return false;
								}
								break;
							}
						case WindowTypes.SunburstArchedHexagonOverlay:
							{
								if (IsVinyl)
								{
									// Vinyl windows qualify only when the width is exactly
									// 2·height or 2·height + 0.5; for example, height 12 with
									// width 24 or 24.5. Non-vinyl windows always get 3 spokes.
									if (wHeight * 2f + 0.5 == wWidth | wHeight * 2f == wWidth)
									{
										NumSpokes = 3;
									}
									else
									{
										return false;
									}
								}
								else
								{
									NumSpokes = 3;
								}
								break;
							}
						case WindowTypes.SunburstHexagonOverlay:
							{
								// Only a vinyl window of height exactly 17.5 has a standard for
								// this shape.
								if (IsVinyl & wHeight == 17.5f)
								{
									NumSpokes = 5;
								}
								else
								{
									return false;
								}
								break;
							}
						case WindowTypes.RectangleSunburstOnSill:
							{
								if (IsVinyl)
								{
									return false;
								}
								NumSpokes = 8;
								break;
							}

						// Any shape not listed, including the triangle and quarter-circle shapes,
						// has no standard.
						default:
							return false;

								#endregion
					} // End Select  

					return true;
				}
			}
			private void ValidateGAIandGlass()
			{

			}
			#endregion

			#region "Default methods constructed for all new grille patterns. You may customize."
			/// <summary>
			/// Always selects "Yes" for "Lower Rectangle Pattern" and makes it visible, so the "No"
			/// remapping of overlay shapes stays off until the user changes it.
			/// </summary>
			private void SetCompanyDefaults(Glass oGlass)
			{
				Question qLowerRectangle = oGlass.Questions["Lower Rectangle Pattern"];

				// Lower Rectangle Pattern Visible & Yes
				qLowerRectangle.CurrentAnswer = qLowerRectangle.Answers["Yes"];
				qLowerRectangle.Visible = true;
			}
			// This function allows one to reorder glass pieces upon import
			private object CustomReorderGlass(Window window, GlassList CurrentGlassOrder)
			{
				// Returns null, the default of object.
				object functionReturnValue = default;
				return functionReturnValue;
			}
			// This function allows one to customize grillebarlist upon import
			private object CustomizePreviousBars(Glass oglass, Window window, GrilleBarList DefaultPrevGBs, JoineryInfo JoineryI)
			{
				// Returns null, the default of object.
				object functionReturnValue = default;
			
				return functionReturnValue;
			}
		
			private bool CallCustomConditionLibrary(string FunctionName, Window oWindow)
			{

				// Runs the shared library function "CustomCondition" in "CSSharedFunctions" with
				// the condition name and window, and converts the result to bool with VB rules.
				return Conversions.ToBoolean((object)LibraryObject.RunPKLibraryClassFunction(200, "CSSharedFunctions", "CustomCondition", new object[] { FunctionName, oWindow }));

			}
			// Both window.fld and glass.fld may be referred to in the debugging script so the methods should have two identical functions
			// but window vs. glass would be passed in.
			// Method Overloading which has String strQG parameter
			public string GetQuestionCurrentBackEndValue(AWindow oW, string strQG, string strQ, [Optional, DefaultParameterValue(false)] bool bCheckVisiblity, [Optional, DefaultParameterValue("")] ref string strStringValue)
			{
				// Returns "" when the window or the named question group is missing; otherwise it
				// hands the question to the primary overload.
				if (oW is object)
				{
					QuestionGroup oQG = oW.QuestionGroups[strQG];
					if (oQG is object)
					{
						Question oQ = oQG.Questions[strQ];
						return GetQuestionCurrentBackEndValue(oQ, bCheckVisiblity, ref strStringValue);
					} // End If oQG
				} // End If
				return "";
			}

			public string GetQuestionCurrentBackEndValue(VSAWrapping oWrap, string strQG, string strQ, [Optional, DefaultParameterValue(false)] bool bCheckVisiblity, [Optional, DefaultParameterValue("")] ref string strStringValue)
			{
				// Works the same way as the AWindow overload but reads the question group from a
				// VSAWrapping.
				if (oWrap is object)
				{
					QuestionGroup oQG = oWrap.QuestionGroups[strQG];
					if (oQG is object)
					{
						Question oQ = oQG.Questions[strQ];
						return GetQuestionCurrentBackEndValue(oQ, bCheckVisiblity, ref strStringValue);
					} // End If oQG
				} // End If
				return "";
			}
			// Method Overloading which has String strQ parameter
			// Works for both window questions and grled questions, window and glass in the debugger are passed in as grilleapp... meh.
			public string GetQuestionCurrentBackEndValue(AGrilleApp oGrilleApp, string strQ, [Optional, DefaultParameterValue(false)] bool bCheckVisiblity, [Optional, DefaultParameterValue("")] ref string strStringValue)
			{
				// The Count > 0 check means a grille app with no questions returns "" without a
				// lookup.
				if (oGrilleApp is object && oGrilleApp.Questions.Count > 0)
				{
					Question oQ = oGrilleApp.Questions[strQ];
					return GetQuestionCurrentBackEndValue(oQ, bCheckVisiblity, ref strStringValue);
				} // End If oQG	
				return "";
			}
			// This is the primary method that is called. All othe overloading methods call into here
			public string GetQuestionCurrentBackEndValue(Question oQ, [Optional, DefaultParameterValue(false)] bool bCheckVisiblity, [Optional, DefaultParameterValue("")] ref string strStringValue)
			{
				if (oQ is object)
				{
					// The current answer is validated before its backend name is read.
					ValidateCurrentAnswer(oQ);
					// strStringValue is set to the backend name even when the visibility check
					// below then makes the method return "".
					strStringValue = oQ.CurrentAnswerBackendName;
					if (bCheckVisiblity)
					{
						// A question that is hidden still counts when its common logic value is
						// CriteriaGroupLocked.
						if (oQ.Visible || oQ.CommonLogicValue == CommonLogicValues.CriteriaGroupLocked)
						{
							return strStringValue;
						} // End If oQ.Visible
					}
					else
					{
						return strStringValue;
					}
					// End If passedParam
				} // End If oQ
				return "";
			} // End GetQuestionCurrentBackEndValue Method

			/// <summary>
			/// Resolves the shape used for the standards. With no glass it returns window.Shape
			/// unchanged. Otherwise it starts from the glass shape and applies the "No" remapping,
			/// and then the window-shape overrides below, which take precedence.
			/// </summary>
			private WindowTypes GetFENMEROGlassShape(Glass oGlass, AWindow window)
			{

				// The unique feature is the implementation of glass level changes
				// in the joinery utilities.

				// We check to see if a Lower Rectangle Yes/No is there. 
				Question oQ;
				WindowTypes shape = window.Shape;

				if (oGlass is object)
				{
					shape = oGlass.GlassShape;

					oQ = oGlass.Questions["Lower Rectangle Pattern"];
					if (oQ is object)
					{
						// CompareString is called with text comparison off, so only the exact
						// string "No" matches.
						if (oQ.Visible && Operators.CompareString(oQ.CurrentStringValue, "No", false) == 0)
						{
							switch (shape)

							{
								case WindowTypes.SunburstExactRightTriangle2:
									shape = WindowTypes.SunburstExactRightTriangle;
									break;
								// stand. triangle
								case WindowTypes.SunburstHexagonOverlay:
									shape = WindowTypes.SunburstArchedHexagonOverlay;
									break;
								// hexagon
								case WindowTypes.SunburstRightQuartercircleOverlay:
									shape = WindowTypes.SunburstLeftQuartercircleOverlay;
									break;
								// right quarter circle
								case WindowTypes.SunburstRightSemicircleOverlay:
									shape = WindowTypes.SunburstSemicircleOverlay;
									// standard semicircle
									break;
								case WindowTypes.SunburstTrapezoidOverlay:
									shape = WindowTypes.SunburstTrapezoid;
									break;
								// desc: trapezoid
								case WindowTypes.SunburstPentagonOverlay:
									shape = WindowTypes.SunburstRectangleOverlay;
									// desc: true pentangle
									break;
								case WindowTypes.SunburstLeftSemicircleOverlay:
									shape = WindowTypes.SunburstLeftSemicircle;
									break;
							}
						}
					}
					// The following is added for modifications in which different cuts 
					// are used for different shapes but still use the same style. I.E. - True Penta for trapazoid.
					switch (window.Shape)
					{
						case WindowTypes.SunburstArchedHexagonOverlay:
							float dCallDiff = 1.0f / 4.0f;
							// A window within 0.25 of having height equal to half its width counts
							// as a semicircle overlay; for example, width 48 and height 24.2
							// differ by 0.2.
							if (Math.Abs(window.Width / 2f - window.Height) <= dCallDiff)
							{
								shape = WindowTypes.SunburstSemicircleOverlay;
							}
							break;
						case WindowTypes.SunburstLeftSemicircleOverlay:

							if (window.Dimensions["Frame Short Side"] is object)
							{
								var iLF_Height = window.Dimensions["Frame Short Side"].Value;
								// 30 / 15 evaluates to 2, so a "Frame Short Side" value of 2 or
								// less switches the shape to SunburstLeftSemicircle.
								float iSR = 30f / 15f;
								if (iLF_Height <= iSR)
								{
									shape = WindowTypes.SunburstLeftSemicircle;
								}
							}
							break;
					}
				}
				return shape;
			}
		
			// This function will add stndard settings for FENMERO Spring line Bar
			private void SetSpringlineBarSettings(ref JoineryInfo TempJI, Glass oGlass, AWindow window)
			{

				// Uses the raw glass shape, with no "No" remapping, and falls back to the window
				// shape when there is no glass.
				WindowTypes shape = oGlass is object ? oGlass.GlassShape : window.Shape;
				switch (shape)
				{
					case WindowTypes.SunburstPentagonOverlay:
						break;
					default:
						// Every shape except SunburstPentagonOverlay gets an offset of minus half
						// the bar thickness; a thickness of 0.75 gives −0.375. The pentagon keeps
						// whatever offset it already had.
						TempJI.SpringlineBarOffset = -(window.Grilleapp.BarThickness / 2f);
						break;
				}
				// Set for every shape, and it replaces the MinDLODistance value that
				// GetJoineryType assigned earlier.
				TempJI.LowerRectangleMinimumDLOLegHeight = 6f;
			}
			#endregion
	   #endregion

	}
}
