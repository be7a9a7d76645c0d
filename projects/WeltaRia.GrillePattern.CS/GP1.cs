/*
 * Provides helpers for a grille pattern class: plane geometry (point distance, line slope and
 * intercept, point-to-line distance), standard lite counts, joinery settings and question
 * relabelling. GetStandardNum reads glass[GlassNum] and window to get the "Typical" lite counts.
 * It also sets which "Grille Division Type" answers are visible and may set a dynamic default.
 * GetJoineryType reads the Grilleapp bar and spacer answers and writes limits, octagon, surround
 * and checkrail values into the JoineryInfo it is given. It also renames and locks questions on
 * every glass. SetCompanyDefaults and IsReverseCottage each work on a single glass or window.
 */
using System;
using System.Collections.Generic;
using Microsoft.VisualBasic;
using Microsoft.VisualBasic.CompilerServices;
using TormeVex;


namespace WeltaRia.GrillePattern
{
	public partial class GP1 : clsGrillePattern
	{
		#region Custom Specify  Functions
		/// <summary>
		/// Euclidean distance, worked in double and narrowed to float; for example (0,0) to (3,4)
		/// gives 5.
		/// </summary>
		private float CalcLength(float sx1, float sy1, float sx2, float sy2)
		{		
			return (float)Math.Sqrt(Math.Pow(sx1 - sx2, 2) + Math.Pow(sy1 - sy2, 2));
		}
		
        /// <summary>
        /// Slope is rise over run between the two points, and the intercept comes from the start
        /// point; for example (0,1) and (2,5) give dM = (1-5)/(0-2) = 2 and dB = 1. The results go
        /// out through the ref parameters, so on an exception they keep whatever the caller passed
        /// in. Callers must screen out vertical lines first, as Calculate_Perpendicular_Distance
        /// does.
        /// </summary>
        private void Calculate_m_b(float sStartx, float sStarty, float sEndX, float sEndY, ref double dM, ref double dB)
		{
			try
			{
				// Every operand is float, so the slope is computed at float precision before it is
				// widened to double.
				dM = (sStarty - sEndY) / (sStartx - sEndX);
				dB = sStarty - dM * sStartx;
			}
			catch(Exception ex)
			{
			}
		}

        private double Calculate_Perpendicular_Distance(double dLineStartX, double dLineStartY, double dLineEndX, double dLineEndY, double sX, double sY)
		{
			#region Summary Information
			// Calculates the shortest distance from a (sX,sY) cordinted to a line
			// defined by (dLineStartX, dLineStartY) and (dLineEndX, dLineEndY).
			//
			// This distance is equal to the shortest distance from some point 
			// (sX,sY) to the line defined by [(y-y1)/(x-x1)] = [(y2-y1)/(x2-x1)]
			// This distance is always perpendicular to the line defined by the 
			// previous equation.
			#endregion
			
		 double distance;
			
			// Lines whose x ends differ by less than 0.001 count as vertical, which avoids a
			// near-infinite slope. The distance is then the horizontal offset; for example, for
			// line x=2 and point (5,3) it is 3.
			if(Math.Abs(dLineStartX - dLineEndX) < 0.001)//Vertical Line
			{
				distance = Math.Abs(sX - dLineStartX);
			}
			else
			{
				double m = 0, b = 0;
				// The inputs are narrowed to float here, so m and b carry float precision. The
				// distance is |y - mx - b| / sqrt(m²+1); for example, line y=x (m=1, b=0) and
				// point (0,2) give 2/sqrt(2) ≈ 1.414.
				Calculate_m_b((float)dLineStartX, (float)dLineStartY, (float)dLineEndX, (float)dLineEndY, ref m, ref b); 
				//Translate into y = mx + b format
			
				distance = Math.Abs(sY - m * sX - b) / Math.Sqrt(Math.Pow(m, 2) + 1);
			}
			return distance;
		}	
		#endregion

		#region Standard Number
		/// <summary>
		/// Returns true only when the "Typical" pattern has positive counts both wide and high.
		/// Each output is a one-element array. The result is fixed from "Typical" before the
		/// current answer can replace the outputs further down. As side effects it changes answer
		/// visibility and the default on the glass's "Grille Division Type" question.
		/// </summary>
		private bool GetStandardNum
            (int GlassNum, ref int[] StdNumWide, ref int[] StdNumHigh)
		{
			bool result = false;
			Dictionary<string,int[]> lightStyles;
            Glass queryGlass;
            queryGlass = glass[GlassNum];
			
			StdNumWide = new int[1];
			StdNumHigh = new int[1];
			lightStyles = new Dictionary<string,int[]>();
			// Both keys start with 0,0 pairs taken from the fresh zeroed arrays. Any pattern that
			// GetDefaultLitePatterns leaves at zero therefore reads as having no lites.
			lightStyles.Add("Typical",new []{StdNumWide[0],StdNumHigh[0]});
			lightStyles.Add("Typical 1",new []{StdNumWide[0],StdNumHigh[0]});
			GetDefaultLitePatterns(queryGlass, window, ref lightStyles);
			StdNumWide[0] = lightStyles["Typical"][0];
			StdNumHigh[0] = lightStyles["Typical"][1];
						
			// Both counts must be positive: 3 by 2 gives true, and 3 by 0 gives false.
			if ((StdNumWide[0] > 0) & (StdNumHigh[0] > 0))
			{
				result = true;
			}
			else
			{
				result = false;
			}

            Question gridDivQuestion = queryGlass.Questions["Grille Division Type"];
            if (gridDivQuestion != null) // Should never be null, but just in case..
            {
                foreach (string sAnswer in lightStyles.Keys)
                {
                    // The trailing space means plain "Typical" is never touched here. Only
                    // variants such as "Typical 1", plus any other keys the pattern lookup added,
                    // are processed, and only if the question has a matching answer.
                    if (sAnswer.StartsWith("Typical ") && gridDivQuestion.Answers[sAnswer] != null)
                    {
                        switch (sAnswer)
                        {
                            case "Typical 1":
                                // "Typical 1" is shown only when the custom condition allows it,
                                // and other variants are shown by default. The count check just
                                // below then hides any variant without positive counts, whichever
                                // branch was taken.
                                gridDivQuestion.Answers[sAnswer].Visible = CallCustomConditionLibrary("RunTypical1GrilleDivisionType", (Window)window);
                                break;
                            default:
                                gridDivQuestion.Answers[sAnswer].Visible = true;
                                break;
                        }

                        int gc = lightStyles[sAnswer][0];
                        int gr = lightStyles[sAnswer][1];
                        if (!(gc > 0 & gr > 0))
                        {
                            gridDivQuestion.Answers[sAnswer].Visible = false;
                        }
                    }
                }

                // Make sure default/dynamic defaulting works if needed
                if (Conversions.ToBoolean(window.LibraryObject.RunPKLibraryClassFunction(200, "CSSharedFunctions", "QATranslate_IsTranslateAllowed", new object[] { window, 63 })))
                    gridDivQuestion.AnsweredBy = AnsweredBy.NoOne;
                // Dynamic defaulting runs when the shared library accepts the question's
                // answered-by state, or when the answer came from a project override. A new
                // default is set only if defaulting is allowed and "Typical 1" exists and is
                // visible. Otherwise the current default is left alone.
                if (Conversions.ToBoolean(window.LibraryObject.RunPKLibraryClassFunction(200, "CSSharedFunctions", "DynamicDefaulting_IsAnsweredByValid_Question", new object[] { gridDivQuestion, window })) || gridDivQuestion.AnsweredBy == AnsweredBy.ProjectOverride)
                {
                    string sNewDefaultAnswer = "";
                    if (Conversions.ToBoolean(window.LibraryObject.RunPKLibraryClassFunction(200, "CSSharedFunctions", "DynamicDefaulting_IsDynamicDefaultingAllowed_Question", new object[] { gridDivQuestion, window, 1028 })))
                    {
                        Answer ddAns = gridDivQuestion.Answers["Typical 1"];
                        if (ddAns != null && ddAns.Visible)
                            sNewDefaultAnswer = "Typical 1";
                    }

                    // Set it, or don't..it's ok!
                    if (sNewDefaultAnswer != "")
                        window.LibraryObject.RunPKLibraryClassFunction(200, "CSSharedFunctions", "DynamicDefaulting_SetDynamicDefault_Question", new object[] { gridDivQuestion, sNewDefaultAnswer });
                }

                // Redetermine number of lites
                if (gridDivQuestion.CurrentAnswer != null && gridDivQuestion.CurrentAnswer.BackendName.StartsWith("Typical ") && lightStyles.ContainsKey(gridDivQuestion.CurrentAnswer.BackendName))
                {
                    // When the current answer is a "Typical" variant with a pattern entry, the
                    // outputs take its counts. For example, a current "Typical 1" of 4 by 3 makes
                    // the outputs 4 and 3, while the return value still reflects "Typical".
                    StdNumWide[0] = lightStyles[gridDivQuestion.CurrentAnswer.BackendName][0];
                    StdNumHigh[0] = lightStyles[gridDivQuestion.CurrentAnswer.BackendName][1];
                }
            }

			return result;
		}
		#endregion

		#region Joinery Type
		/// <summary>
		/// Fills CustomJoinery in a fixed order: the minimum distance, the conditional maximum
		/// distance, octagon and surround overrides, then the checkrail. In between it relabels
		/// questions on every glass using the bar size answers read at the start.
		/// </summary>
		private void GetJoineryType(ref JoineryInfo CustomJoinery, Glass oGlassRef)
		{
			#region Initialization
			float i;
			string CurrentAnswerBackendName;
			string SecondBarBackendName;
			string CustomBarBackendName;
			string CustomSecondBarBackendName;
			string InternalSpacerAnswer;
			string DivisionType;
			string sMessage = "";

			// sMessage is passed by ref, so it is cleared before each read and each call starts
			// with an empty message.
			CurrentAnswerBackendName = GetQuestionCurrentBackEndValue(Grilleapp.Questions["Bar Size"], true, ref sMessage);
			sMessage = "";
			SecondBarBackendName = GetQuestionCurrentBackEndValue(Grilleapp.Questions["Second Bar Size"], true, ref sMessage);
			sMessage = "";
			CustomBarBackendName = GetQuestionCurrentBackEndValue(Grilleapp.Questions["Custom Bar Size"], true, ref sMessage);
			sMessage = "";
			CustomSecondBarBackendName = GetQuestionCurrentBackEndValue(Grilleapp.Questions["Custom Second Bar Size"], true, ref sMessage);
			sMessage = "";
			InternalSpacerAnswer = GetQuestionCurrentBackEndValue(Grilleapp.Questions["Internal Spacers"], true, ref sMessage);

			// Stays "None" when there is no glass or no division question, which turns off both
			// MaxDLODistance branches below.
			DivisionType = "None";
            if (oGlassRef != null && oGlassRef.Questions["Grille Division Type"] != null)
            {
                sMessage = "";
                DivisionType = GetQuestionCurrentBackEndValue(oGlassRef.Questions["Grille Division Type"], true, ref sMessage);
            }

			CustomJoinery.MinDLODistance = Grilleapp.MinDistance;

			#region Joinery Feature Compatibility h/w Specify DLO
			#region 3/4 and Larger Bar  & Internal Spacer  & Specify Division Type
			// When an internal spacer is chosen and a division is specified, a 5/8" bar gets 48
			// and any other bar gets 68. For GAI 10 with a division, a "Profile" bar gets 68 and
			// any other bar gets 48. If neither case applies, MaxDLODistance is not assigned here
			// and keeps its incoming value.
			if ((!(InternalSpacerAnswer == "None") & !(InternalSpacerAnswer == "")) & !(DivisionType == "None"))
			{
				if (CurrentAnswerBackendName == "5/8\"")
				{
					CustomJoinery.MaxDLODistance = 48f;
				}
				else
				{
					CustomJoinery.MaxDLODistance = 68f;
				}
			}
			else if (Grilleapp.GAI == 10 & !(DivisionType == "None")) //Patio Door
			{
				if (CurrentAnswerBackendName.Contains("Profile"))
				{
					CustomJoinery.MaxDLODistance = 68f;
				}
				else
				{
					CustomJoinery.MaxDLODistance = 48f;
				}
			}
			#endregion
			#endregion

			CustomJoinery.CustomSpecifyValid = true;
			#region Octagon Joinery
			// Worked example with BarThickness 1.0: i = 1 - 0.875 = 0.125, which is raised to
			// 0.25. The offset is then -(0.75)/2 = -0.375, and it is reduced by 0.375·tan(22.5°) ≈
			// 0.155, giving ≈ -0.530. The tangent argument works out to π/8.
			if (Grilleapp.GAI == 20)
			{
				//Override above settings
				CustomJoinery.OctagonDivision = OctagonDivisionType.DivisionFromCorners;
                i = 0f;
                float gap = 0.4375f; 

				i = Grilleapp.BarThickness - gap * 2;
                // Math.Max here uses the double overload, so the result is cast back to float and
                // never falls below 0.25.
                i = (float)Math.Max(i, 0.25);
				CustomJoinery.OctagonOffsetFromCorner = -(Grilleapp.BarThickness - i) / 2;
				CustomJoinery.OctagonOffsetFromCorner = (float)(CustomJoinery.OctagonOffsetFromCorner - ((Grilleapp.BarThickness - i) / 2) * Math.Tan(45 / 180.0 * Math.PI / 2));
			}
			#endregion

			#region Light Speed Joinery
			// For GAI 5 every surround offset, surround width and light speed offset is set to the
			// same head offset value.
			if (Grilleapp.GAI == 5)
			{
				CustomJoinery.SurroundSettings.HasSurround = true;
				CustomJoinery.SurroundSettings.SurroundHeadOffsetfromDLO = 0.34375f;
				CustomJoinery.SurroundSettings.SurroundSideOffsetfromDLO = CustomJoinery.SurroundSettings.SurroundHeadOffsetfromDLO;
				CustomJoinery.SurroundSettings.SurroundSillOffsetfromDLO = CustomJoinery.SurroundSettings.SurroundHeadOffsetfromDLO;
				CustomJoinery.SurroundSettings.SurroundHeadWidth = CustomJoinery.SurroundSettings.SurroundHeadOffsetfromDLO;
				CustomJoinery.SurroundSettings.SurroundSideWidth = CustomJoinery.SurroundSettings.SurroundHeadOffsetfromDLO;
				CustomJoinery.SurroundSettings.SurroundSillWidth = CustomJoinery.SurroundSettings.SurroundHeadOffsetfromDLO;
				CustomJoinery.LightSpeedHeightOffset = CustomJoinery.SurroundSettings.SurroundHeadOffsetfromDLO;
				CustomJoinery.LightSpeedWidthOffset = CustomJoinery.SurroundSettings.SurroundHeadOffsetfromDLO;
			}
			#endregion
			#endregion

			#region Hide Questions Questions
			
			i = 0;

			foreach (Glass tempGlass in glass)
			{
				#region Grille Division Type
				// These lookups have no null checks, so every glass must carry these four answers
				// and the two "Bring ... Bars Through" questions.
				tempGlass.Questions["Grille Division Type"].Answers["Typical"].DisplayName = "Traditional Default Division";
				tempGlass.Questions["Grille Division Type"].Answers["Typical 1"].DisplayName = "Modern Default Division";
				tempGlass.Questions["Grille Division Type"].Answers["Custom"].DisplayName = "Specify Division";
				tempGlass.Questions["Grille Division Type"].Answers["Custom Specify"].DisplayName = "Specify Division & Bar Placement";
				#endregion

				#region Horizontal & Vertical Bars Through
				tempGlass.Questions["Bring Horizontal Bars Through"].DisplayName = "Align Horizontal Bars";
				tempGlass.Questions["Bring Vertical Bars Through"].DisplayName = "Align Vertical Bars";
				#endregion

				#region PWL
				sMessage = "";
				String sMaterial = GetQuestionCurrentBackEndValue(window, "Unit", "Sash Material", true, ref sMessage);
				// For fiberglass with the new door panel condition and a colonial panel style,
				// both specify-division options are hidden. The && chain checks each null before
				// HelpDescription is read.
				if (sMaterial == "Fiberglass" && CallCustomConditionLibrary("IsNewKDoorPanels", (Window)window) &&
					window.QuestionGroups["Unit"] != null &&
					window.QuestionGroups["Unit"].Questions["Panel Style"] != null &&
					window.QuestionGroups["Unit"].Questions["Panel Style"].CurrentAnswer != null &&
					window.QuestionGroups["Unit"].Questions["Panel Style"].CurrentAnswer.HelpDescription.Contains("COLONIAL"))
				{
					tempGlass.Questions["Grille Division Type"].Answers["Custom"].Visible = false;
					tempGlass.Questions["Grille Division Type"].Answers["Custom Specify"].Visible = false;
				}
				#endregion

				#region Number of Lites
				string mod = "Debug Only: ";

				Question debugQuestion = tempGlass.Questions["Number of Lites"];
				if (debugQuestion != null)
				{
					// The Contains check adds the prefix only once, so repeated calls don't stack
					// it. The question is also locked and made unselectable.
					if (!debugQuestion.DisplayName.Contains(mod))
						debugQuestion.DisplayName = mod + debugQuestion.DisplayName;
					debugQuestion.Locked = true;
					debugQuestion.CommonLocked = CommonLock.NoSelect;
				}

				debugQuestion = tempGlass.Questions["Number of Rectangle Lites"];
				if (debugQuestion != null)
				{
					if (!debugQuestion.DisplayName.Contains(mod))
						debugQuestion.DisplayName = mod + debugQuestion.DisplayName;
					debugQuestion.Locked = true;
					debugQuestion.CommonLocked = CommonLock.NoSelect;
				}

				debugQuestion = tempGlass.Questions["Number of Radius Lites"];
				if (debugQuestion != null)
				{
					if (!debugQuestion.DisplayName.Contains(mod))
						debugQuestion.DisplayName = mod + debugQuestion.DisplayName;
					debugQuestion.Locked = true;
					debugQuestion.CommonLocked = CommonLock.NoSelect;
				}
				#endregion

				#region BackendName
				//--Change the Display Name of the source bar sizes to be bar sizes only not applied to --\\
				foreach (Question qgClicked in tempGlass.Questions)
				{
					// For each "Applied" question, the glass description is prefixed once,
					// "Applied" becomes "Bar" and the question is unlocked. "Yes" is relabelled
					// with the second bar size at order 20, and "No" with the main bar size at
					// order 10, so "No" lists first.
					if (qgClicked.BackendName.Contains("Applied"))
					{
						string glassDescriptionAdd = GetGlassDescription(tempGlass, window.glass, window, ref JoineryI);
						if (glassDescriptionAdd != null && glassDescriptionAdd != "" && !qgClicked.DisplayName.Contains(glassDescriptionAdd))
							qgClicked.DisplayName = glassDescriptionAdd + " " + qgClicked.DisplayName;
						qgClicked.DisplayName = qgClicked.DisplayName.Replace("Applied", "Bar");
						qgClicked.Locked = false;
						
						#region Yes/No
						foreach (Answer mainAns in qgClicked.Answers)
						{
							if (mainAns.BackendName == "Yes")
							{
								mainAns.DisplayName = SecondBarBackendName;
								// When the chosen bar answer is "Custom", the custom size value is
								// shown instead of the word "Custom".
								if (mainAns.DisplayName == "Custom")
								{
									mainAns.DisplayName = CustomSecondBarBackendName;								
								}
                                mainAns.Order = 20;
                                if (Grilleapp.Questions["Second Bar Size"] != null)
                                {
                                    if (Grilleapp.Questions["Second Bar Size"].CurrentAnswer != null)
                                    {
                                        mainAns.HelpImage = Grilleapp.Questions["Second Bar Size"].CurrentAnswer.HelpImage;
                                    }
                                }
							}
                            else if (mainAns.BackendName == "No")
							{
								mainAns.DisplayName = CurrentAnswerBackendName;
								if (mainAns.DisplayName == "Custom")
								{
									mainAns.DisplayName = CustomBarBackendName;
								}
                                mainAns.Order = 10;
								if (Grilleapp.Questions["Bar Size"] != null && Grilleapp.Questions["Bar Size"].CurrentAnswer != null)
								{
									mainAns.HelpImage = Grilleapp.Questions["Bar Size"].CurrentAnswer.HelpImage;
								}
							}
						}
						#endregion
					}
				}
				#endregion
				i = i + 1;
			}
			#endregion

			#region Custom Spacer Specify

            // When a second bar size is chosen, the checkrail is set per bar, with its thickness
            // taken from the second bar's float value, or from the custom second bar's value when
            // the choice is "Custom".
            if (!(SecondBarBackendName == "None" | SecondBarBackendName == ""))
            {
                float Max;
                Max = (float)Grilleapp.Questions["Second Bar Size"].CurrentFloatValue;
                if (SecondBarBackendName == "Custom")
                {
                    Max = (float)Grilleapp.Questions["Custom Second Bar Size"].CurrentFloatValue;
                }

                CustomJoinery.CheckrailSetup = CheckRailSetups.SelectperBar;
                CustomJoinery.CheckrailThickness = Max;
                CustomJoinery.HasCheckrail = true;
            }

			#endregion
		}
		#endregion

		#region Reorder Glass
		private void ValidateGAIandGlass(ref bool[] Valid)
		{
			return;
		}
        #endregion

		#region SetCompanyDefaults
		/// <summary>
		/// Sets every "Applied" question's current answer to "No". If a question has several "No"
		/// answers the last one wins, and a question without one keeps its current answer.
		/// </summary>
		private void SetCompanyDefaults(Glass oGlass)
		{
			foreach (Question oQuestion in oGlass.Questions)
			{
				if (oQuestion.BackendName.Contains("Applied"))
				{
					foreach (Answer oAnswer in oQuestion.Answers)
					{
						if (oAnswer.BackendName == "No")
						{
							oQuestion.CurrentAnswer = oAnswer;
						}
					}
				}
			}
		}
		#endregion

		#region CustomReorderGlass
		private object CustomReorderGlass(Window window, GlassList CurrentGlassOrder)
		{
			return null;
		}
        #endregion

		#region CustomizePreviousBars
		private object CustomizePreviousBars(Glass oglass, Window window, GrilleBarList DefaultPrevGBs, JoineryInfo JoineryI)
		{
			return null;
		}
        #endregion

        #region NonStandardSpecial DH
        private bool IsDH3W3H(AWindow SourceWindow)
		{
			string Width;
			string Height;
			Width = "";
			Height = "";

			switch (Width.ToString())
			{
				case "24":
				case "28":
				case "32":
				case "36":
					switch (Height.ToString())
					{
						case "40":
						case "42":
							return true;
					}
					break;
			}

			return false;
		}
        #endregion

        #region Cottage
        /// <summary>
        /// Reverse cottage means a "Custom" sash split whose custom percentage is below 50: 40
        /// gives true, and 50 gives false. Because &amp; binds tighter than &amp;&amp;, the
        /// Contains and percentage tests run only after the null checks have passed.
        /// </summary>
        private bool IsReverseCottage(AWindow SourceWindow)
		{
            Dimension dSashSplitType = SourceWindow.Dimensions["Sash Split"];
            Dimension dCustomSashSplitPercentage = SourceWindow.Dimensions["Custom Sash Split"];
 
			if (dSashSplitType != null && dCustomSashSplitPercentage != null && 
                dSashSplitType.CurrentAnswer != null && 
                dSashSplitType.CurrentAnswer.BackendName.Contains("Custom") & dCustomSashSplitPercentage.Value < 50f)
            {
                return true;
            }
            return false;
		}
        #endregion
    }
}
