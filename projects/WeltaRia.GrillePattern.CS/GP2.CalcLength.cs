/*
 * Provides plane-geometry helpers, builds the joinery settings for one glass and configures its
 * support bars, and reads answer backend names through a chain of overloads. GetJoineryType starts
 * from a fresh JoineryInfo and adds surround settings for one GAI value. It then walks the class's
 * glass list to relabel, lock and track grille questions, and sets daylight-opening visibility on
 * the last glass. It finishes by passing the struct by ref to SetupSupportBars, which picks
 * support-bar or single-spoke settings from the GAI, the bar answers, the glass shape and the
 * height left after offsets. Each GetQuestionCurrentBackEndValue overload narrows its container to
 * a Question and hands off to the Question overload.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using System.Runtime.InteropServices;
using Microsoft.VisualBasic;
using Microsoft.VisualBasic.CompilerServices;

namespace WeltaRia.GrillePattern
{
	public partial class GP2: clsGrillePattern
	{
		/// <summary>
		/// Straight-line distance between the two points, computed in double by Pythagoras and
		/// narrowed to float; the differences are squared, so point order does not matter, e.g.
		/// (0,0) to (3,4) gives sqrt(9 + 16) = 5.
		/// </summary>
		private float CalcLength(float sx1, float sy1, float sx2, float sy2)
		{
			return (float)Math.Sqrt(Math.Pow(sx1 - sx2, 2) + Math.Pow(sy1 - sy2, 2));
		}

		/// <summary>
		/// Fills dM and dB for the line y = dM*x + dB through the two points, e.g. (0,1) and (2,5)
		/// give dM = (1-5)/(0-2) = 2 and dB = 1 - 2*0 = 1. The division is done in float, so points
		/// with equal x give no finite slope; callers handle vertical lines first, as
		/// Calculate_Perpendicular_Distance does.
		/// </summary>
		private void Calculate_m_b(float sStartx, float sStarty, float sEndX, float sEndY, ref double dM, ref double dB)
		{
			try
			{
				dM = (sStarty - sEndY) / (sStartx - sEndX);
				dB = sStarty - dM * sStartx;
			}
			catch (Exception exception)
			{
				// Any exception is recorded with the VB ProjectData and then cleared, so the
				// caller sees no error and keeps whatever dM and dB held at that point.
				ProjectData.SetProjectError(exception);
				Exception ex =  exception;
				ProjectData.ClearProjectError();
			}
		}

		/// <summary>
		/// Distance from (sX, sY) to the infinite line through the two given points, not to the
		/// segment between them. A line whose x values differ by less than 0.001 is treated as
		/// vertical and measured horizontally. Otherwise |y - m*x - b| / sqrt(m^2 + 1) is used,
		/// e.g. the line (0,0)-(2,2) gives m = 1 and b = 0, and the point (0,2) gives |2 - 0 - 0| /
		/// sqrt(2), about 1.414.
		/// </summary>
		private double Calculate_Perpendicular_Distance(double dLineStartX, double dLineStartY, double dLineEndX, double dLineEndY, double sX, double sY)
		{
			double dTempValue = default;
			double dPerpendicularDistance;
			if (Math.Abs(dLineStartX - dLineEndX) < 0.001)
			{
				dPerpendicularDistance = Math.Abs(sX - dLineStartX);
			}
			else
			{
				double dM = default;
				// Coordinates are narrowed to float for Calculate_m_b, so large coordinates lose
				// precision; dTempValue receives the intercept b.
				Calculate_m_b((float)dLineStartX, (float)dLineStartY, (float)dLineEndX, (float)dLineEndY, ref dM, ref dTempValue);
				dPerpendicularDistance = Math.Abs(sY - dM * sX - dTempValue) / Math.Sqrt(Math.Pow(dM, 2) + 1);
			}

			return dPerpendicularDistance;
		}

		/// <summary>
		/// Builds the JoineryInfo for oglass, and as a side effect edits question names, locks and
		/// visibility on every glass in the class's glass list. Fields not set here keep their zero
		/// defaults until SetupSupportBars and its helpers fill more of them.
		/// </summary>
		private JoineryInfo GetJoineryType(Glass oglass)
		{
			var tempJI = new JoineryInfo();
			tempJI.StandardDOSize = 4f;
			tempJI.StandardNumberOfSpokes = 1;
			var sStringValue = "";
			// sStringValue is reset before each lookup because the overload writes into it only
			// when the question exists, so a stale value from the previous call would otherwise
			// carry over.
			var sBarSize = GetQuestionCurrentBackEndValue(Grilleapp.Questions["Bar Size"], true, ref sStringValue);
			sStringValue = "";
			var sBarSize50 = GetQuestionCurrentBackEndValue(Grilleapp.Questions["Second Bar Size"], true, ref sStringValue);
			// For this GAI value the surround is enabled and all three offsets and all three
			// widths are set to the same value as the head offset.
			if (Grilleapp.GAI == 5)
			{
				tempJI.SurroundSettings.HasSurround = true;
				tempJI.SurroundSettings.SurroundHeadOffsetfromDLO = 0.34375f;
				tempJI.SurroundSettings.SurroundSideOffsetfromDLO = tempJI.SurroundSettings.SurroundHeadOffsetfromDLO;
				tempJI.SurroundSettings.SurroundSillOffsetfromDLO = tempJI.SurroundSettings.SurroundHeadOffsetfromDLO;
				tempJI.SurroundSettings.SurroundHeadWidth = tempJI.SurroundSettings.SurroundHeadOffsetfromDLO;
				tempJI.SurroundSettings.SurroundSideWidth = tempJI.SurroundSettings.SurroundHeadOffsetfromDLO;
				tempJI.SurroundSettings.SurroundSillWidth = tempJI.SurroundSettings.SurroundHeadOffsetfromDLO;
			}

			// Create vertical/horizontal bar trackers:
			var aHorzTrackers = new List<bool>();
			// Each tracker gets one entry per glass whose question exists and has a current
			// answer: false for Centered or None, true for any other answer.
			var aVertTrackers = new List<bool>();

			// Modify the Division Type Answers and turn on Debugging:
			foreach (Glass gltemp in glass)
			{
				// Display names are rewritten on every call and for every glass, not only for
				// oglass.
				gltemp.Questions["Grille Division Type"].Answers["Typical"].DisplayName = "Standard Default Division";
				gltemp.Questions["Grille Division Type"].Answers["Custom"].DisplayName = "Specify Division";

				// Marginal Daylight units The Division Type is currently locked in until we have a lite pattern
				sStringValue = "";
				// The sash-material lookup checks visibility, so a hidden question returns an
				// empty string and fails the comparison. CompareString with false is a
				// case-sensitive binary compare. The custom-condition library is called only when
				// the material matches, because && short-circuits.
				if (Operators.CompareString(GetQuestionCurrentBackEndValue(window, "Unit", "Sash Material", true, ref sStringValue), "Fiberglass", false) == 0 && CallCustomConditionLibrary("IsNewKDoorPanels", (Window)(object)window))
				{
					// Each indexer result is null-checked before it is dereferenced, in order from
					// group to answer. Only a Panel Style whose help description contains MARGINAL
					// locks the division type and hides its Custom answer.
					if (!ReferenceEquals(window.QuestionGroups["Unit"], null) && !ReferenceEquals(window.QuestionGroups["Unit"].Questions["Panel Style"], null) && !ReferenceEquals(window.QuestionGroups["Unit"].Questions["Panel Style"].CurrentAnswer, null) && window.QuestionGroups["Unit"].Questions["Panel Style"].CurrentAnswer.HelpDescription.Contains("MARGINAL"))
					{
						gltemp.Questions["Grille Division Type"].Locked = true;
						gltemp.Questions["Grille Division Type"].Answers["Custom"].Visible = false;
					}
				}

				// Track that we've modified the display names for debug only questions:
				var sDisplayText = "Debug Only: ";
				Question qTemp;
				qTemp = gltemp.Questions["Horizontal Bars"];
				if (!ReferenceEquals(qTemp, null))
				{
					if (!ReferenceEquals(qTemp.CurrentAnswer, null))
					{
						var sBackEndValue = qTemp.CurrentAnswer.BackendName;
						// The single | evaluates both comparisons; the result is true when the
						// answer is exactly Centered or exactly None.
						if (Operators.CompareString(sBackEndValue, "Centered", false) == 0 | Operators.CompareString(sBackEndValue, "None", false) == 0)
						{
							aHorzTrackers.Add(false);
						}
						else
						{
							aHorzTrackers.Add(true);
						}
					}
				}

				qTemp = gltemp.Questions["Vertical Bars"];
				if (!ReferenceEquals(qTemp, null))
				{
					if (!ReferenceEquals(qTemp.CurrentAnswer, null))
					{
						var sBackEndValue = qTemp.CurrentAnswer.BackendName;
						if (Operators.CompareString(sBackEndValue, "Centered", false) == 0 | Operators.CompareString(sBackEndValue, "None", false) == 0)
						{
							aVertTrackers.Add(false);
						}
						else
						{
							aVertTrackers.Add(true);
						}
					}
				}

				//Custom Division (questions may or may not be there based on style):
				qTemp = gltemp.Questions["Number of Lites"];
				if (!ReferenceEquals(qTemp, null))
				{
					// The Contains check keeps the "Debug Only: " prefix from stacking when this
					// method runs again on the same questions.
					if (!qTemp.DisplayName.Contains(sDisplayText))
					{
						qTemp.DisplayName = sDisplayText + qTemp.DisplayName;
					}
					// Locked is set directly and CommonLocked is set to always locked, so the
					// question stays locked under both mechanisms.
					qTemp.Locked = true;
					qTemp.CommonLocked = CommonLock.eCL_AlwaysLocked;
				}

				qTemp = gltemp.Questions["Number of Rectangle Lites"];
				if (!ReferenceEquals(qTemp, null))
				{
					if (!qTemp.DisplayName.Contains(sDisplayText))
					{
						qTemp.DisplayName = sDisplayText + qTemp.DisplayName;
					}
					qTemp.Locked = true;
					qTemp.CommonLocked = CommonLock.eCL_AlwaysLocked;
				}

				qTemp = gltemp.Questions["Number of Radius Lites"];
				if (!ReferenceEquals(qTemp, null))
				{
					if (!qTemp.DisplayName.Contains(sDisplayText))
					{
						qTemp.DisplayName = sDisplayText + qTemp.DisplayName;
					}
					qTemp.Locked = true;
					qTemp.CommonLocked = CommonLock.eCL_AlwaysLocked;
				}

			}
			// End For each...

			var glTemp1 = glass[glass.Count - 1];
			// Only the last glass in the list gets the daylight-opening visibility. For example,
			// trackers [false, true] OR together to true and the question is shown. An empty
			// tracker list leaves blnIsValid false and hides the question.
			if (!ReferenceEquals(glTemp1, null))
			{
				var qTemp = glTemp1.Questions["Horizontal Bar Daylight Opening"];
				if (!ReferenceEquals(qTemp, null))
				{
					var blnIsValid = false;
					if (!ReferenceEquals(aHorzTrackers, null))
					{
						foreach (var bResults in aHorzTrackers)
							blnIsValid = bResults | blnIsValid;
						qTemp.Visible = blnIsValid;
					}
				}
				qTemp = glTemp1.Questions["Vertical Bar Daylight Opening"];
				if (!ReferenceEquals(qTemp, null))
				{
					var blnIsValid = false;
					if (!ReferenceEquals(aVertTrackers, null))
					{
						foreach (var bResults in aVertTrackers)
							blnIsValid = bResults | blnIsValid;
						qTemp.Visible = blnIsValid;
					}
				}
			}
			// MinDaylightOpening is copied from the grille app before SetupSupportBars gets the
			// struct.
			tempJI.MinDaylightOpening = Grilleapp.MinDistance;

			// JoineryInfo is a struct, so it is passed by ref; without ref, the support-bar and
			// spoke settings written by SetupSupportBars would be lost.
			SetupSupportBars(ref tempJI, oglass, window);

			return tempJI;
		}

		private void ValidateGAIandGlass(ref bool[] Valid)
		{
		}

		private void GetCompanyMaximums(Glass oGlass)
		{
		}

		private void SetCompanyDefaults(Glass oGlass)
		{
		}

		private object CustomReorderGlass(Window window, GlassList CurrentGlassOrder)
		{
			object vReturnVar = default;

			return vReturnVar;
		}

		/// <summary>
		/// For a product type whose name contains "Stile", previous bars that start with a division
		/// bar are replaced by an empty list. Count is checked before [0] is indexed, so an empty
		/// list is returned unchanged.
		/// </summary>
		private GrilleBarList CustomizePreviousBars(Glass oglass, Window window, GrilleBarList DefaultPrevGBs, JoineryInfo JoineryI)
		{
			if (window.ProductType.ToString().Contains("Stile") && DefaultPrevGBs.Count > 0 && DefaultPrevGBs[0].GrilleBarType == GrilleBarTypes.gtDivision)
			{
				DefaultPrevGBs = new GrilleBarList();
			}

			return DefaultPrevGBs;
		}

		/// <summary>
		/// Sets support-bar and spoke settings on tempJI and the Number Wide answer on oGlass. Only
		/// GAI 10 or 15 can mark the glass as a candidate. For a candidate, the DLO height minus
		/// the head offset, the sill offset and the bar thickness must exceed
		/// fMinSupportBarPlacement for stub supports to be used. If supports do not fit, a single
		/// spoke is drawn where the spoke was found valid. bOctagon first means "candidate" and
		/// later means "supports fit".
		/// </summary>
		private void SetupSupportBars(ref JoineryInfo tempJI, Glass oGlass, AWindow Window)
		{
			SegmentList DOSegs = default;
			float fDLOWidth = default, fDLOHeight = default;
			var oLadder = new LadderSegs();
			float fHeadOffset = default, fSillOffset = default;
			var offsets = new Offsets();
			double[] iCrossCuts = default;
			//Harcode the specific parts we need, then reduce later:
			var bIsSpokeValid = false;
			// The minimum placement starts at 48. GAI 10 raises it to 68 when the bar size
			// contains "Profile". GAI 15 starts at 68 and drops back to 48 for a bar size
			// containing "5/8".
			float fMinSupportBarPlacement = 48;
			var bOctagon = false;
			// A null Window or Grilleapp leaves bOctagon false, so the later use of
			// Window.Grilleapp.BarThickness is reached only when both are non-null.
			if (!ReferenceEquals(Window, null))
			{
				if (!ReferenceEquals(Window.Grilleapp, null))
				{
					switch (Window.Grilleapp.GAI)
					{
						case 10:
							{
								bOctagon = true;
								Question oTemp = Window.Grilleapp.Questions["Bar Size"];
								if (!ReferenceEquals(oTemp, null) && !ReferenceEquals(oTemp.CurrentAnswer, null))
								{
									if (oTemp.CurrentAnswer.BackendName.Contains("Profile"))
									{
										fMinSupportBarPlacement = 68;
									}
								}

								break;
							}

						case 15:
							{
								bOctagon = true;
								fMinSupportBarPlacement = 68;

								Question oTemp = Window.Grilleapp.Questions["Internal Spacers"];
								if (!ReferenceEquals(oTemp, null) && !ReferenceEquals(oTemp.CurrentAnswer, null))
								{
									// For GAI 15, an Internal Spacers answer of None clears the
									// candidate flag, so no supports or spoke follow.
									if (Operators.CompareString(oTemp.CurrentAnswer.BackendName, "None", false) == 0)
									{
										bOctagon = false;
									}
								}

								oTemp = Window.Grilleapp.Questions["Bar Size"];
								if (!ReferenceEquals(oTemp, null) && !ReferenceEquals(oTemp.CurrentAnswer, null))
								{
									if (oTemp.CurrentAnswer.BackendName.Contains("5/8"))
									{
										fMinSupportBarPlacement = 48;
									}
								}

								break;
							}
					}
				}

			}

			// Now thats determined, handle determining support bar visibility for spoke
			if (bOctagon)
			{
				// A spoke is considered only for the two octagon shapes whose glass width is
				// greater than 30.
				switch (oGlass.GlassShape)
				{
					case WindowTypes.gtOctagonCasement:
					case WindowTypes.gtOctagonDoubleHung:
						{
							if (oGlass.Width > 30)
							{
								bIsSpokeValid = true;
							}

							break;
						}
				}

				// Reset so we simple change this bool based on below calc.
				bOctagon = false;

				// Determine for all:
				if (!ReferenceEquals(oGlass, null))
				{
					//Set offset settings:
					switch (tempJI.DivisionStartPoint)
					{
						// When this is called from GetJoineryType, DivisionStartPoint still holds
						// its zero default, Based_From_DaylightOpening, so DOSegments is used.
						// Based_From_OS_Frame matches neither case and leaves DOSegs null.
						case DivisionStartPointEnum.Based_From_DaylightOpening:
							{
								DOSegs = oGlass.DOSegments;
								break;
							}

						case DivisionStartPointEnum.Based_From_Glass:
							{
								DOSegs = oGlass.GlassSegments;
								break;
							}
					}

					// Get Size:
					GetDOWidth(oGlass, Window, ref fDLOWidth, ref fDLOHeight, ref tempJI);

					// Get Pattern Mins/Offsets
					GetLadderCount(oGlass, ref oLadder);
					// GetOffsets needs the segments chosen above and the ladder filled by
					// GetLadderCount, so these calls must stay in this order.
					GetOffsets(oGlass, DOSegs, oLadder, tempJI.DivisionStartPoint, tempJI.DivisionEndPoint, ref offsets, ref iCrossCuts);

					// Final Coord determination
					if (!ReferenceEquals(offsets.LeftOffsets, null))
					{
						// By default the last left offset acts as the head offset and the last
						// right offset as the sill offset; the shape switch below may replace them
						// with the last head offset.
						fHeadOffset = offsets.LeftOffsets[offsets.LeftOffsets.Length - 1];
					}

					if (!ReferenceEquals(offsets.RightOffsets, null))
					{
						fSillOffset = offsets.RightOffsets[offsets.RightOffsets.Length - 1];
					}

					switch (oGlass.GlassShape)
					{
						// These shapes use the last head offset for both head and sill.
						case WindowTypes.gtCircle:
						case WindowTypes.gtOctagonCasement:
						case WindowTypes.gtOctagonDoubleHung:
						case WindowTypes.gtTriangleTop:
						case WindowTypes.gtMiddleTriangleTopAndBottom:
							{
								if (!ReferenceEquals(offsets.HeadOffsets, null))
								{
									fHeadOffset = offsets.HeadOffsets[offsets.HeadOffsets.Length - 1];
									fSillOffset = offsets.HeadOffsets[offsets.HeadOffsets.Length - 1];
								}

								break;
							}

						// For these shapes the facing decides which side gets the head offset:
						// outie replaces only the sill value, innie replaces only the head value.
						// Any other facing keeps the left/right values.
						case WindowTypes.gtRoundTop:
						case WindowTypes.gtGothic:
						case WindowTypes.gtTriangleBottom:
						case WindowTypes.gtMiddleTriangleBottom:
							{
								switch (oGlass.GlassFacing)
								{
									case FacingTypes.ftOutie: // Sill off angle/head
										{
											if (!ReferenceEquals(offsets.HeadOffsets, null))
											{
												fSillOffset = offsets.HeadOffsets[offsets.HeadOffsets.Length - 1];
											}

											break;
										}

									case FacingTypes.ftInnie:
										{// Head off angle/sill
											if (!ReferenceEquals(offsets.HeadOffsets, null))
											{
												fHeadOffset = offsets.HeadOffsets[offsets.HeadOffsets.Length - 1];
											}

											break;
										}
								}

								break;
							}
					}

					// The space left for a support bar, e.g. height 80 with offsets 5 and -5 and a
					// thickness of 1 gives 80 - 5 - 5 - 1 = 69. That is greater than 68, so
					// supports are used. A height of 78 gives 67 and fails. Abs makes the sign of
					// an offset irrelevant, and the test is strictly greater.
					float TestSpace = fDLOHeight - System.Math.Abs(fHeadOffset) - System.Math.Abs(fSillOffset) - Window.Grilleapp.BarThickness;
					if (TestSpace > fMinSupportBarPlacement)
					{
						bOctagon = true;
					}
				}
			}

			// Set support bar visibility
			Question oQ = oGlass.Questions["Number Wide"];
			if (!ReferenceEquals(oQ, null))
			{
				// Number Wide is reset to "0" on every call so an earlier "1" does not persist.
				// When supports fit, it becomes "1" and is hidden; otherwise its visibility is
				// left as it was.
				oQ.CurrentAnswer = oQ.Answers["0"];
				if (bOctagon)
				{
					tempJI.SupportBarPurpose = SupportBarOrientations.HorizontalComponentsOnly;
					tempJI.SupportBarsValid = SupportBarsValid.StubSupports;
					tempJI.HorizontalSupportBarDivision = SupportBarDivision.BetweenPrairieBars;
					tempJI.VerticalSupportBarDivision = SupportBarDivision.BetweenPrairieBars;
					oQ.CurrentAnswer = oQ.Answers["1"];
					oQ.Visible = false;
				}
			}
			// The spoke is drawn only as a fallback when a spoke was valid but support bars did
			// not fit.
			if (bIsSpokeValid && bOctagon == false)
			{
				// Draw spoke under supports in this case
				tempJI.SpokeOptions = SpokeOptionsEnum.Draw1Spoke;
			}
		}
		private bool CallCustomConditionLibrary(string FunctionName, Window oWindow)
		{
			// Runs the named condition through the library's CustomCondition function on
			// CSSharedFunctions, passing the function name and window, and converts the returned
			// object with the VB Conversions.ToBoolean rules.
			var result = Conversions.ToBoolean(LibraryObject.RunPKLibraryClassFunction(200, "CSSharedFunctions", "CustomCondition", new object[] { FunctionName, oWindow }));
			return result;
		} // End CallCustomConditionLibrary
		private object CustomerSpecificQuestionChangeLogic(Question changedquestion, Question origquestion)
		{
			object vReturnVar = default;

			return vReturnVar;
		}

		#region GetQuestionCurrentBackEndValue Overloads

		// These functions return empty string if object, questions, answers are nothing or invalid - and if checking visiblity, if the questions are not visible

		/// <summary>
		/// Gets the current answer's backend name
		/// </summary>
		/// <param name="oW">AWindow object</param>
		/// <param name="strQG">Question Group name</param>
		/// <param name="strQ">Question name</param>
		/// <param name="bCheckVisiblity">Check Visiblity to return empty string if NOT visible</param>
		/// <param name="strStringValue">String value of current answer's backend name</param>
		/// <returns>String value of current answer's backend name</returns>
		public string GetQuestionCurrentBackEndValue(AWindow oW, string strQG, string strQ, [Optional, DefaultParameterValue(false)] bool bCheckVisiblity, [Optional, DefaultParameterValue("")] ref string strStringValue)
		{
			if (!ReferenceEquals(oW, null))
			{
				// The group is null-checked here, but the question is not, because the Question
				// overload performs that check.
				var qg = oW.QuestionGroups[strQG];
				if (!ReferenceEquals(qg, null))
				{
					var oQ = qg.Questions[strQ];
					return GetQuestionCurrentBackEndValue(oQ, bCheckVisiblity, ref strStringValue);
				}
			}
			return "";
		}

		/// <summary>
		/// Gets the current answer's backend name
		/// </summary>
		/// <param name="oWrap">VSAWrapping object</param>
		/// <param name="strQG">Question Group name</param>
		/// <param name="strQ">Question name</param>
		/// <param name="bCheckVisiblity">Check Visiblity to return empty string if NOT visible</param>
		/// <param name="strStringValue">String value of current answer's backend name</param>
		/// <returns>String value of current answer's backend name</returns>
		public string GetQuestionCurrentBackEndValue(VSAWrapping oWrap, string strQG, string strQ, [Optional, DefaultParameterValue(false)] bool bCheckVisiblity, [Optional, DefaultParameterValue("")] ref string strStringValue)
		{
			if (!ReferenceEquals(oWrap, null))
			{
				var qg = oWrap.QuestionGroups[strQG];
				if (!ReferenceEquals(qg, null))
				{
					var oQ = qg.Questions[strQ];
					return GetQuestionCurrentBackEndValue(oQ, bCheckVisiblity, ref strStringValue);
				}
			}
			return "";
		}

		/// <summary>
		/// Gets the current answer's backend name
		/// </summary>
		/// <param name="oGrilleApp">AGrilleApp object</param>
		/// <param name="strQ">Question name</param>
		/// <param name="bCheckVisiblity">Check Visiblity to return empty string if NOT visible</param>
		/// <param name="strStringValue">String value of current answer's backend name</param>
		/// <returns>String value of current answer's backend name</returns>
		public string GetQuestionCurrentBackEndValue(AGrilleApp oGrilleApp, string strQ, [Optional, DefaultParameterValue(false)] bool bCheckVisiblity, [Optional, DefaultParameterValue("")] ref string strStringValue)
		{
			if (!ReferenceEquals(oGrilleApp, null))
			{
				// Questions.Count is checked before the name indexer is used, so an empty
				// collection returns "" without indexing.
				if (oGrilleApp.Questions.Count > 0)
				{
					var oQ = oGrilleApp.Questions[strQ];
					return GetQuestionCurrentBackEndValue(oQ, bCheckVisiblity, ref strStringValue);
				}
			}
			return "";
		}

		/// <summary>
		/// Gets the current answer's backend name
		/// </summary>
		/// <param name="oQ">Question object</param>
		/// <param name="bCheckVisiblity">Check Visiblity to return empty string if NOT visible</param>
		/// <param name="strStringValue">String value of current answer's backend name</param>
		/// <returns>String value of current answer's backend name</returns>
		public string GetQuestionCurrentBackEndValue(Question oQ, [Optional, DefaultParameterValue(false)] bool bCheckVisiblity, [Optional, DefaultParameterValue("")] ref string strStringValue)
		{
			if (!ReferenceEquals(oQ, null))
			{
				// ValidateCurrentAnswer runs before the backend name is read. strStringValue is
				// written even when the visibility check then returns "", so a caller can still
				// read a hidden question's backend name through the ref argument.
				ValidateCurrentAnswer(oQ);
				strStringValue = oQ.CurrentAnswerBackendName;
				if (bCheckVisiblity)
				{
					// The question counts as visible if either its own Visible flag or its
					// common-logic value says visible.
					if (oQ.Visible || oQ.CommonLogicValue == CommonLogicValues.eCV_Visible)
					{
						return strStringValue;
					}
				}
				else
				{
					return strStringValue;
				}
			}
			return "";
		}
		#endregion GetQuestionCurrentBackEndValue Overloads
		#region " ENUMS "

		public enum BringThroughOptions //4 combos - (4 values where each limits opposite direction on placement)
        {
			MustMatch = 0,
			CanDiffer = 5,
			MustMatchAnyGDT = 10,
		}
		public enum CSOrientation
		{
			None,
			Sill,
			LeftSide,
			Head,
			RightSide,
			LeftStepHead,
			RightStepHead,
			OctagonHead
		}

		public enum CenterValidTypes
		{
			Only_When_Both_are_Not,
			Always
		}

		public enum CheckRailSetups
		{
			Vertical,
			Horizontal,
			VerticalAndHorizontal,
			SelectperBar
		}

		public enum ConstructionType
		{
			Miter,
			LapSillThrough,
			LapHeadThrough,
			LapSideThrough
		}
		/// <summary>
		/// Zero is Based_From_DaylightOpening, so a fresh JoineryInfo starts there.
		/// SetupSupportBars handles only the first two members.
		/// </summary>
		public enum DivisionStartPointEnum
		{
			Based_From_DaylightOpening,
			Based_From_Glass,
			Based_From_OS_Frame = 3
		}

		public enum DivisionType
		{
			DaylightOpening,
			CenterLine
		}

		public enum FLWType
		{
			LitePattern13,
			LitePattern14,
			LitePattern12 = 5,
			Custom = 10
		}
		public enum FrankDivisionEndPoint
		{
			DLO,
			CenterLine = 5
		}

		public enum FrankDivisionStartPoint
		{
			Based_From_DaylightOpening,
			Based_From_Glass,
			Based_From_OS_Frame = 3,
			Based_From_True_DLO = 5
		}

		public enum FrankHorBarDivisionType
		{
			Frame,
			DLO
		}

		public enum HorizontalBarOptions
		{
			Top_And_Bottom,
			Top_Only,
			Bottom_Only,
			None
		}

		public enum InternalStartPointEnum
		{
			Based_From_Glass = 0,
			Based_From_DaylightOpening = 5
		}
		public enum OctagonPatternTypes
		{
			Normal,
			VerticalHorizontalBarsOnly = 5,
			AngledBarsCutDown = 10
		}

		public enum PatternTypes
		{
			Prairie,
			DblPrairie = 5,
			Ladder = 10,
			Frank = 15
		}

		public enum SpokeAngleTypes
		{
			EqualArchLenghts,
			EqualAngle
		}

		/// <summary>
		/// NA is the zero member, so every new JoineryInfo starts with no spoke until
		/// SetupSupportBars sets Draw1Spoke.
		/// </summary>
		public enum SpokeOptionsEnum //If other functions are run that change the support bar visibility, add adjustments as needed.
		{
			NA, //supports are not valid regardless of visibility
			Draw1Spoke, //Supports should be visible, only draws 1 spoke when supports or visible and then the spoke angle ans number answer is repalced with this
			AllowSpokeSelection //show answered spoke number and angle questions 
		}

		public enum StandardOptions
		{
			Prairie,
			Perimeter,
			PerimeterAroundUnits = 5
		}
		public enum SupportBarDivision
		{
			UnitHeight,
			ShortSide = 5,
			ExtQuarterCircleTallSide = 10,
			ExtQuarterEyebrowTallSideVisible = 11,
			ExtEyebrowShortSideVisible = 12,
			BetweenPrairieBars = 15
		}
		public enum SupportBarOrientations
		{
			none,
			AllComponents = 5,
			VerticalComponentsOnly = 10,
			Headonly = 15,
			SillOnly = 20,
			HorizontalComponentsOnly = 25,
			SillAndSides = 30
		}

		public enum SupportBarsValid
		{
			None,
			StubSupports = 5,
			FullSupports = 10,
			OptionalSupports = 15,
			MidBarSupport = 20
		}
		public enum TopBarDivisionTypes
		{
			TallPoint,
			ShortPoint = 5
		}

		public enum VerticalBarOptions
		{
			Left_And_Right,
			Left_Only,
			Right_Only,
			None
		}
		#endregion ENUMS
		#region " USER STRUCT "

		public struct AnswerStructure
		{
			public string Name;
			public bool Visible;
			public float FloatValue;
		}
		/// <summary>
		/// Holds both generic and typed segment references plus the cut angles, endpoints, radii
		/// and bounding data of one component, with Orientation taken from CSOrientation.
		/// </summary>
		public struct CompSegment
		{
			public SegmentList SegList;
			public ISegment Seg;
			public GP2.CSOrientation Orientation;
			public LineSegment LineSeg;
			public RadiusSegment RadSeg;
			public double JoineryStartAngle;
			public double JoineryEndAngle;
			public double StartCutAngle;
			public double EndCutAngle;
			public Point StartPoint;
			public Point EndPoint;
			public double CompLength;
			public float OSRadius;
			public float ISRadius;
			public double RadiusStartAngle;
			public double RadiusEndAngle;
			public double RadiusSweepAngle;
			public float OAWidth;
			public float OAHeight;
			public float OAStartX;
			public float OAStartY;
			public RadiusBox RadiusBox;
		}
		public struct CompSettings
		{
			public float SillO;
			public float SideO;
			public float LeftSideO;
			public float RightSideO;
			public float HeadO;
			public float SillT;
			public float SideT;
			public float LeftSideT;
			public float RightSideT;
			public float HeadT;
			public GP2.ConstructionType RectSill;
			public GP2.ConstructionType RectHead;
			public GP2.ConstructionType PolyPointHead;
			public GP2.ConstructionType PolyPointSill;
			public GP2.ConstructionType PolyTrapSSide;
			public GP2.ConstructionType PolyTrapTSide;
			public GP2.ConstructionType PolyClipHead;
			public GP2.ConstructionType PolyParaSill;
			public GP2.ConstructionType PolyParaHead;
			public GP2.ConstructionType RadSill;
			public GP2.ConstructionType RadEyeSill;
			public GP2.ConstructionType RadQEyeTSide;
			public GP2.ConstructionType RadExtEyeSide;
			public GP2.ConstructionType RadGothicHead;
		}
		public struct FrankSetting
		{
			public float StandardFrankSize;
			public bool FrankSizeVisible;
			//Vars
			public FrankDivisionStartPoint FrankDivStartPoint;
			public FrankDivisionEndPoint FrankDivEndPoint;
			public GP2.FLWType StandardFrankType;
			public bool StandardFullVerticalBar;
			public bool StandardFullHorizontalBar;
			public bool ShowFrankType;
			public TopBarDivisionTypes SecondFrankBarDivisionPoint;
			public bool AllowExtraVerticalBars;
			public GP2.DivisionType ExtraBarDivisionType;
			public int StandardNumWide;
		}
		/// <summary>
		/// new JoineryInfo() zeroes every field, so any enum field not set explicitly holds its
		/// zero member, e.g. PatternType Prairie, SupportBarsValid None and SupportBarPurpose none.
		/// </summary>
		public struct JoineryInfo
		{
			//Structures:
			public float InternalBarThickness;
			public bool InternalDrawn2InsideSpacer;
			public float InternalInsideSpacerOffset;
			public InternalStartPointEnum InternalSpacerOffsetPoint;
			public bool AllDOsSame;
			public baseGrilleStructure ExteriorGrilles;
			public baseGrilleStructure InteriorGrilles;
			public baseGrilleStructure InternalGrilles;
			public float MinDaylightOpening;
			public float MaxDaylightOpening;
			public float MinCenterVerticalDLO;
			public float MinCenterHorizontalDLO;
			public StandardOptions StandardType;
			public bool PerimeterValid;
			public CenterValidTypes CenterValid;
			public DivisionType DivisionEndPoint;
			public DivisionStartPointEnum DivisionStartPoint;
			public float VerticalAlignmentTolerance;
			public float HorizontalAlignmentTolerance;
			public float LightSpeedHeightOffset;
			public float LightSpeedWidthOffset;
			public float LightSpeed_SillOffset;
			public float LightSpeed_HeadOffset;
			public SurroundSettings SurroundSettings;
			public bool ReorderGlass;
			//12/23 - for stile DO sizing changes
			public bool DOSizing;
			//Used for 2-High bottom sash divided hardcoded otherwise horizontals will shot one way on weird moves
			public float upperGlassVertOffset;
			//Spoke/Support bar related:
			public SpokeOptionsEnum SpokeOptions;
			public bool SplitSillBar;
			public bool SillSupport;
			public SupportBarOrientations SupportBarPurpose;
			public SupportBarDivision VerticalSupportBarDivision;
			public SupportBarDivision HorizontalSupportBarDivision;
			public SupportBarCustomizationPerShape SupportBarCustomization;
			public SupportBarsValid SupportBarsValid;
			//bar setups
			public HorizontalBarOptions StandardHorzBars;
			public VerticalBarOptions StandardVertBars;
			public float StandardDOSize;
			public float StandardVertDOSize;
			public float StandardHorzDOSize;
			public float StandardBarToBarSpacing;
			public LadderSegs standardLadders;
			//Spokes:
			public float StandardNumberOfSpokes;
			//misc:
			public PatternTypes PatternType;
			public bool LockMultiDLODivisionType;
			public bool CustomSpecifyValid;
			public FrankSetting FrankSettings;
			public BringThroughOptions BringThroughOption;
			public bool HeadSillIntersectionInvalid;
			//New Checkrail stuff:
			public float CheckrailThickness;
			public CheckRailSetups CheckrailSetup;
			public bool HasCheckrail;
			public float InternalBarThickness_Checkrail;
			public SpokeAngleTypes SpokeAngleType;
			public FrankHorBarDivisionType FrankDivType;
			public bool AllowOctagonSettings;
			public OctagonPatternTypes StandardOctagonSetting;
		}
		/// <summary>
		/// Filled by GetLadderCount and passed to GetOffsets in SetupSupportBars.
		/// </summary>
		public struct LadderSegs
		{
			public int LadderCount;
			public int Head;
			public int LeftSide;
			public int RightSide;
			public int Sill;
		}
		/// <summary>
		/// The arrays stay null until GetOffsets fills them. SetupSupportBars reads only the last
		/// element of the head, left and right arrays and null-checks each one first.
		/// </summary>
		public struct Offsets
		{
			public float[] HeadOffsets;
			public float[] LeftOffsets;
			public float[] RightOffsets;
			public float[] SillOffsets;
		}
		public struct QtsQuestionList
		{
			public ArrayList alQTS;
		}
		public struct QuestionStructure
		{
			public string Name;
			public QuestionTypes QuestionType;
			public bool Visible;
			public ArrayList Answers;
		}
		public struct RadiusBox
		{
			public Point StartPoint;
			public Point EndPoint;
		}
		/// <summary>
		/// Reached through JoineryInfo.SupportBarCustomization.
		/// </summary>
		public struct SupportBarCustomizationPerShape
		{
			public float HalfRoundAboveSpringline_SpringlineBarOffset;
			public float QuarterRoundAboveSpringline_SupportBarAdjust;
			public bool ExtendedQuarterShapes_DrawBothHorizontalSupports;
		}
		/// <summary>
		/// GetJoineryType fills every field for GAI 5 and leaves them zero, with HasSurround false,
		/// otherwise.
		/// </summary>
		public struct SurroundSettings
		{
			public bool HasSurround;
			public float SurroundSillOffsetfromDLO;
			public float SurroundSideOffsetfromDLO;
			public float SurroundHeadOffsetfromDLO;
			public float SurroundSillWidth;
			public float SurroundSideWidth;
			public float SurroundHeadWidth;
		}
		/// <summary>
		/// One instance each describes the exterior, interior and internal grilles in JoineryInfo,
		/// and each carries its own surround settings.
		/// </summary>
		public struct baseGrilleStructure
		{
			public bool DrawGrilleBars;
			public float BarThickness;
			public float CheckRailBarThickness;
			public bool DrawToCutLength;
			public float CopingOffset;
			public float CopingOffsetSide;
			public float CopingOffsetSill;
			public float CopingOffsetHead;
			public DivisionStartPointEnum CopingStartPoint;
			public Glass Glass;
			public GrilleBarList GBList;
			public SurroundSettings SurroundSettings;
		}
		#endregion USER STRUCT

	}
}
