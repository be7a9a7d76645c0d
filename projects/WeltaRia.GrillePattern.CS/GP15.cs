/*
 * Supplies the pattern-specific logic for one grille pattern: line-geometry helpers, shape-based
 * limits on the "Number of Spokes" answers, a JoineryInfo record of joinery settings, company
 * defaults, and lookups of a question's current backend value. GetJoineryType builds the record.
 * It resolves the effective glass shape through GetFENMEROGlassShape, fills in bar, angle,
 * eyebrow, light-speed and surround values, and relabels and locks the lite-count questions on
 * every glass. It then passes the record by ref to SetSpringlineBarSettings,
 * SetRadiusSpokeSettings and StandardSpokeAngles, in that order. All question lookups end in the
 * Question overload, which validates the current answer before reading it.
 */
using Microsoft.VisualBasic;
using System;
using System.Drawing;
using System.Drawing.Drawing2D;
using System.Runtime.InteropServices;
using Microsoft.VisualBasic.CompilerServices;
using WeltaRia;

namespace WeltaRia.GrillePattern
{
	public partial class GP15 : clsGrillePattern
	{
		#region Utilities + Perpendicular distance calcs per 11169
		/// <summary>
		/// Straight-line distance between two points; for example (0,0) and (3,4) give sqrt(9+16) =
		/// 5.
		/// </summary>
		private float CalcLength(float sx1, float sy1, float sx2, float sy2)
		{
			return (float)Math.Sqrt(Math.Pow(sx1 - sx2, 2) + Math.Pow(sy1 - sy2, 2));
		}

		/// <summary>
		/// Produces slope and intercept of the line through two points, so that y = dM*x + dB. For
		/// example (0,1) and (2,5) give dM = 4/2 = 2 and dB = 1 - 2*0 = 1. If the try block throws,
		/// both ref values keep whatever the caller passed in.
		/// </summary>
		private void Calculate_m_b(float sStartx, float sStarty, float sEndX, float sEndY, ref double dM, ref double dB)
		{
			try
			{
				dM = (sStarty - sEndY) / (sStartx - sEndX);
				dB = sStarty - dM * sStartx;
			}
			catch(Exception)
			{
			}
		}

		/// <summary>
		/// Distance from point (sX, sY) to the infinite line through the two endpoints, not to the
		/// segment, so points beyond either end are not clamped. For example, the line (0,0)-(2,2)
		/// gives dM = 1, dB = 0, and the point (0,2) gives |2 - 0 - 0| / sqrt(2) ≈ 1.414.
		/// </summary>
		private double Calculate_Perpendicular_Distance(Double dLineStartX, Double dLineStartY, Double dLineEndX, Double dLineEndY, Double sX, Double sY)
		{
			Double dB = 0, dShortestDist;
			Double dM = 0;

			// Lines whose x values differ by less than 0.001 are treated as vertical at x =
			// dLineStartX, which keeps Calculate_m_b from dividing by a near-zero run.
			if (Math.Abs(dLineStartX - dLineEndX) < 0.001)
			{
				dShortestDist = Math.Abs(sX - dLineStartX);
			}
			else
			{
				// The endpoints are narrowed to float for the slope calculation, so the slope
				// carries only single precision even though the result is a double.
				Calculate_m_b((float)dLineStartX, (float)dLineStartY, (float)dLineEndX, (float)dLineEndY, ref dM, ref dB);
				dShortestDist = Math.Abs(sY - dM * sX - dB) / Math.Sqrt(Math.Pow(dM, 2) + 1);
			}

			return dShortestDist;
		}
		#endregion

		#region Wizard
		#region Custom Questions
		private Object CustomerSpecificQuestionChangeLogic(Question changedquestion, Question origquestion)
		{
			// No custom change logic is applied here; the caller receives null.
			Object CustomerSpecificQuestionChangeLogicRet = default(Object); //custom logic object

			return CustomerSpecificQuestionChangeLogicRet;
		}
		#endregion

		#region Limits
		//Sets the "Company Maximum" limits based on shape
		private void GetCompanyMaximums(Glass oGlass, ref int NumberWide, ref int NumberHigh, ref int NumberOfRadiusBars)
		{
			// All three ref outputs are set to -1 and left there; the only real effect of this
			// method is on which "Number of Spokes" answers are visible.
			NumberWide = -1;
			NumberHigh = -1;
			NumberOfRadiusBars = -1;

			Question NumberOfSpokes = oGlass.Questions["Number of Spokes"];
			// When the question is missing or hidden, answer visibility is left untouched.
			if (!Information.IsNothing(NumberOfSpokes) && NumberOfSpokes.Visible)
			{
				// Every answer is hidden first, so only the values listed for the shape become
				// visible; a shape not named in the switch ends with no visible spoke answers.
				NumberOfSpokes.HideAllAnswers();
				switch (oGlass.GlassShape) //Set Limits based on window Shape
				{
					case WindowTypes.SwtHrt:
					case WindowTypes.HalfEll:
					case WindowTypes.QtrSun:
					case WindowTypes.QtrEllKettop:
					case WindowTypes.QtrSunketTop:
						foreach (Answer answ in NumberOfSpokes.Answers)
						{
							switch (answ.FloatValue)
							{
								case 1f:
								case 2f:
								case 3f:
								case 4f:
								case 5f:
									answ.Visible = true;
									break;
							}
						}

						break;
					case WindowTypes.RectArch:
						foreach (Answer answ in NumberOfSpokes.Answers)
						{
							switch (answ.FloatValue)
							{
								case 1f:
								case 2f:
								case 3f:
								case 4f:
								case 5f:
								case 6f:
								case 7f:
									answ.Visible = true;
									break;
							}
						}

						break;
					case WindowTypes.FullCircl:
						foreach (Answer answ in NumberOfSpokes.Answers)
						{
							switch (answ.FloatValue)
							{
								case 4f:
								case 6f:
								case 8f:
								case 12f:
								case 16f:
									answ.Visible = true;
									break;
							}
						}

						break;
					case WindowTypes.FullEll:
						foreach (Answer answ in NumberOfSpokes.Answers)
						{
							switch (answ.FloatValue)
							{
								case 4f:
								case 6f:
								case 8f:
								case 12f:
								case 16f:
									answ.Visible = true;
									break;
							}
						}

						break;
					case WindowTypes.HalfCircl:
					case WindowTypes.QtrEll:
						foreach (Answer answ in NumberOfSpokes.Answers)
						{
							switch (answ.FloatValue)
							{
								// These two shapes are the only ones whose list also offers zero
								// spokes.
								case 0f:
								case 1f:
								case 2f:
								case 3f:
								case 4f:
								case 5f:
								case 6f:
								case 7f:
									answ.Visible = true;
									break;
							}
						}

						break;
					case WindowTypes.FulAngle60:
					case WindowTypes.Angled60Arch:
					case WindowTypes.Angled45Arch:
					case WindowTypes.FulAngle45:
					case WindowTypes.FulFlorette:
					case WindowTypes.FloretteArch:
						foreach (Answer answ in NumberOfSpokes.Answers)
						{
							switch (answ.FloatValue)
							{
								case 1f:
								case 2f:
								case 3f:
									answ.Visible = true;
									break;
							}
						}
						break;
				}


				// If the shape filter hid the current answer, the first visible answer in
				// collection order becomes current; if none is visible, the current answer stays
				// as it was.
				Answer CurrentAnswer = NumberOfSpokes.Answers[NumberOfSpokes.CurrentAnswer.BackendName];
				if (!CurrentAnswer.Visible)
				{
					foreach (Answer oA in NumberOfSpokes.Answers)
					{
						if (oA.Visible)
						{
							NumberOfSpokes.CurrentAnswer = oA;
							break;
						}
					}
				}
			}
		}

		/// <summary>
		/// A value type, so the setup methods take it by ref to have their changes land in the
		/// caller's copy.
		/// </summary>
		private struct JoineryInfo
		{	     
	        public SpokeJoinery SpokeJoinery; //Joinery used when connecting spokes to the sunburst hub
	        public SpokeAngleType SpokeAngleType; //Method of detemining Spoke Angle positions
	        public float EyebrowMultiplier; // 1 creates standard eyebrows, .5 creates half height eyebrows
	        public float MinEyebrowRadiusRise; //The minimum rise for Eyebrows
	        public float SpringlineBarOffset; //How far away will the bar internal to the springline sit
	        public float LowerRectangleMinimumDLOLegHeight; //How tall may the leg be before it creates a second horizontal bar in the Lower Rectangle.
	        /// <summary>
	        /// Taken from the grille app's light-speed offsets, then overwritten with the surround
	        /// offset when GAI is 5.
	        /// </summary>
	        public float LightSpeedHeightOffset;
	        public float LightSpeedWidthOffset;
	        public SurroundInfo SurroundSettings; //Joinery within and at the surround.
	        public bool CustomSpecifyValid;
	        public bool LowerRectangleYes_NoValid;
	        public PatternType PatternTypeInfo;
	        public bool EllipticalBarValid;
		}

		private enum SpokeJoinery
		{ 
	        StandardSpoke, //Every spoke connects to the hub via a simple tangent from the hub
	        ExtendPast, //Spoke extended past the hub, remainder is cut to either flush with the hub, or exposed to the Outside
	        FirstLegExtended //Spoke Connected to the first leg by extending to intersection with First Leg
		}

		private enum SpokeAngleType
		{ 
	        EqualAngle,
	        EqualArchLengths
		}

		private enum PatternType
		{
	        Diamonds,
	        Scallops
		}

		/// <summary>
		/// GetJoineryType uses the window's own WindowType for spoke angle and eyebrow choices.
		/// Only the elliptical-bar check uses the effective shape from GetFENMEROGlassShape, which
		/// can differ when "Lower Rectangle Pattern" is "No".
		/// </summary>
		private JoineryInfo GetJoineryType(Glass oGlass)
		{
			Single sXOffset;

			string strLoc = "";

			WindowTypes wt = window.WindowType;
			JoineryInfo TempJI = new JoineryInfo()
			{
				CustomSpecifyValid = true,
				LowerRectangleYes_NoValid = true,
				PatternTypeInfo = PatternType.Scallops
			};
			WindowTypes fenmero = GetFENMEROGlassShape(oGlass, window); //Unique case for QtrSun when Lower Rectangle Pattern = "No"
			// The ref argument receives the bar size answer's backend name as a side effect; only
			// the returned string is tested below.
			string barSize = GetQuestionCurrentBackEndValue(Grilleapp.Questions["Bar Size"], true, ref strLoc); //Answers:  	1/2" Flat, 5/8" Flat, 1" Profile, 3/4" Profile, Single Moon(1"), Double Moon(1"), Victorian(1"), Double Moon (5/8"), Victorian (5/8")

			switch (fenmero)
			{
				case WindowTypes.HalfEll:
				case WindowTypes.QtrSun:
				case WindowTypes.FulFlorette:
				case WindowTypes.FloretteArch:
				case WindowTypes.FullEll:
					TempJI.EllipticalBarValid = true;
					// For the listed shapes, the elliptical bar is allowed unless the bar size
					// text contains a 1" or 3/4" profile or a 5/8" flat. For every other shape it
					// keeps the struct default, false.
					if (barSize.Contains("1\" Profile") | barSize.Contains("3/4\" Profile"))
						TempJI.EllipticalBarValid = false;
					else if (barSize.Contains("5/8\" Flat"))
						TempJI.EllipticalBarValid = false;
					break;
			}

			if (window.Dimensions["Frame Radius Point Offset"] != null)
				sXOffset = window.Dimensions["Frame Radius Point Offset"].Value;
			Single sBarAdvanceLength = Grilleapp.BarThickness;

			TempJI.SpokeJoinery = GP15.SpokeJoinery.StandardSpoke;
			// RectArch, SwtHrt, HalfEll, QtrSun and both kettop shapes space spokes by equal arch
			// lengths; every other shape uses equal angles.
			switch (wt)
			{
				case WindowTypes.RectArch:
				case WindowTypes.SwtHrt:
				case WindowTypes.HalfEll:
				case WindowTypes.QtrSun:
					TempJI.SpokeAngleType = GP15.SpokeAngleType.EqualArchLengths;
					break;
				case WindowTypes.QtrEllKettop:
					TempJI.SpokeAngleType = GP15.SpokeAngleType.EqualArchLengths;
					break;
				case WindowTypes.QtrSunketTop:
					TempJI.SpokeAngleType = GP15.SpokeAngleType.EqualArchLengths;
					break;
				default:
					TempJI.SpokeAngleType = GP15.SpokeAngleType.EqualAngle;
					break;
			}

			switch (wt)
			{
				case WindowTypes.RectArch:
				case WindowTypes.SwtHrt:
				case WindowTypes.HalfEll:
				case WindowTypes.QtrSun:
					// Eyebrow height is chosen by an exact, case-sensitive match. "Yes" gives 0.5;
					// otherwise a window under 20 high gives 0.25, else 0.2, so "No" with height
					// 24 gives 0.2. Shapes outside this switch keep 0, which the default step
					// below turns into 1.
					if (Strings.StrComp(oGlass.Questions["Lower Rectangle Pattern"].CurrentStringValue, "Yes", Microsoft.VisualBasic.CompareMethod.Binary) == 0)
						TempJI.EyebrowMultiplier = 1f / 2f;
					else if (window.Height < 20f)
						TempJI.EyebrowMultiplier = 1f / 4f;
					else
						TempJI.EyebrowMultiplier = 1f / 5f;
					// The minimum eyebrow rise is twice the bar thickness; for example, a 0.75 bar
					// needs a rise of at least 1.5.
					TempJI.MinEyebrowRadiusRise = 2f * sBarAdvanceLength;
					break;
			}

			TempJI.LightSpeedHeightOffset = Grilleapp.LightSpeedOffsetHead;
			TempJI.LightSpeedWidthOffset = Grilleapp.LightSpeedOffsetSide;

			//Default Settings
			if (TempJI.EyebrowMultiplier == 0f)
				TempJI.EyebrowMultiplier = 1f;
			TempJI.CustomSpecifyValid = true;

			//Build a Surround Test structure
			if (Grilleapp.GAI == 5)
			{ 
				// With GAI 5, every surround offset and width is 11/32 = 0.34375. Both light-speed
				// offsets are set to the same value, replacing the grille app values copied above.
				TempJI.SurroundSettings.HasSurround = true;
				TempJI.SurroundSettings.SurroundHeadOffsetfromDLO = 11.0f / 32f;
				TempJI.SurroundSettings.SurroundSideOffsetfromDLO = TempJI.SurroundSettings.SurroundHeadOffsetfromDLO;
				TempJI.SurroundSettings.SurroundSillOffsetfromDLO = TempJI.SurroundSettings.SurroundHeadOffsetfromDLO;
				TempJI.SurroundSettings.SurroundHeadWidth = TempJI.SurroundSettings.SurroundHeadOffsetfromDLO;
				TempJI.SurroundSettings.SurroundSideWidth = TempJI.SurroundSettings.SurroundHeadOffsetfromDLO;
				TempJI.SurroundSettings.SurroundSillWidth = TempJI.SurroundSettings.SurroundHeadOffsetfromDLO;

				//Ensure LS+ is also moved over 11/32nds
				TempJI.LightSpeedHeightOffset = TempJI.SurroundSettings.SurroundHeadOffsetfromDLO;
				TempJI.LightSpeedWidthOffset = TempJI.LightSpeedHeightOffset;
			}

			// This loop runs over every glass in the window, not just oGlass. The "Debug Only: "
			// prefix is added only when absent, so repeated calls do not stack it. Each lite-count
			// question is skipped when missing and otherwise locked both locally and in common
			// logic.
			foreach (Glass g in glass)
			{ 
					g.Questions["Grille Division Type"].Answers["Typical"].DisplayName = "Standard Default Division";
					g.Questions["Grille Division Type"].Answers["Custom"].DisplayName = "Specify Division";
					g.Questions["Grille Division Type"].Answers["Custom Specify"].DisplayName = "Specify Division & Bar Placement";
					string QuestionPrefix = "Debug Only: ";
				Question question = g.Questions["Number of Lites"];
					if (question != null)
					{
						if (!question.DisplayName.Contains(QuestionPrefix))
							question.DisplayName = QuestionPrefix + question.DisplayName;
						question.Locked = true;
						question.CommonLocked = CommonLock.Locked;
					}
					Question question2 = g.Questions["Number of Rectangle Lites"];
					if (question2 != null)
					{
						if (!question2.DisplayName.Contains(QuestionPrefix))
							question2.DisplayName = QuestionPrefix + question2.DisplayName;
						question2.Locked = true;
						question2.CommonLocked = CommonLock.Locked;
					}
					Question question3 = g.Questions["Number of Radius Lites"];
					if (question3 != null)
					{
						if (!question3.DisplayName.Contains(QuestionPrefix))
							question3.DisplayName = QuestionPrefix + question3.DisplayName;
						question3.Locked = true;
						question3.CommonLocked = CommonLock.Locked;
					}
					Question question4 = g.Questions["Number of Spider Lites"];
					if (question4 != null)
					{
						if (!question4.DisplayName.Contains(QuestionPrefix))
							question4.DisplayName = QuestionPrefix + question4.DisplayName;
						question4.Locked = true;
						question4.CommonLocked = CommonLock.Locked;
					}
			}

			// These three calls run after every field above is set, so they can read those values
			// and overwrite them through the shared ref record before it is returned.
			SetSpringlineBarSettings(ref TempJI, oGlass, window);
			SetRadiusSpokeSettings(ref TempJI, oGlass, window);

			StandardSpokeAngles(oGlass, window, ref TempJI);

			return TempJI;
		}
		#endregion

		#region Defaults
		/// <summary>
		/// The ref parameters are not touched here. The result is the library function's return
		/// value for this pattern and the glass's index, converted to bool, and it is false when no
		/// library object is loaded.
		/// </summary>
		private bool SetSunburstStandards(Glass oGlass, ref int NumWide, ref int NumHigh, ref int NumRadius, ref int NumSpokes, ref HubType HubType, [Optional, DefaultParameterValue("")] ref string SpokeConfig, [Optional, DefaultParameterValue("Top & Bottom")] ref string HorizontalBars, [Optional, DefaultParameterValue("")] ref string sRadiusType, [Optional, DefaultParameterValue("")] ref string strAdditionalRectOptions)
		{
			bool SetSunburstStandardsRet = default(bool);

			if(!Information.IsNothing(LibraryObject))
			{
				SetSunburstStandardsRet = Conversions.ToBoolean(LibraryObject.RunFunction("GetGrillePatternStandardNum", this, glass.IndexOf(oGlass)));
			}

			return SetSunburstStandardsRet;
		}

		private void ValidateGAIandGlass()
		{
		}

		private void SetCompanyDefaults(Glass oGlass)
		{
			//Need to make sure Questions are only changed relative to the glass that they are originating from for use in the Reorder glass routine.
			//This will help set the number of wide default.
			oGlass.Questions["Lower Rectangle Pattern"].CurrentAnswer = oGlass.Questions["Lower Rectangle Pattern"].Answers["Yes"];
			// Makes the lower rectangle pattern and three wide the starting answers for the given
			// glass only.
			oGlass.Questions["Number Wide"].CurrentAnswer = oGlass.Questions["Number Wide"].Answers["3"];
		}
		#endregion
		#endregion

		#region Auto Ordering and Sorting
		private object CustomReorderGlass(Window window, GlassList CurrentGlassOrder)
		{
			// No custom reordering is done here; the caller receives null.
			object CustomReorderGlassRet = default(object); //custom logic object

			return CustomReorderGlassRet;
		}
		#endregion

		#region Grid Editor
		private object CustomizePreviousBars(Glass oglass, Window window, GrilleBarList DefaultPrevGBs, JoineryInfo JoineryI)
		{
			// No bar customisation is done here; the caller receives null.
			object CustomizePreviousBarsRet = default(object); //custom logic object

			return CustomizePreviousBarsRet;
		}

		#endregion

		#region Misc

		#region QuestionUtilties
		/// <summary>
		/// Resolves the question through its question group and returns "" when the window or group
		/// is missing.
		/// </summary>
		public string GetQuestionCurrentBackEndValue(AWindow oW, string strQG, string strQ, [Optional, DefaultParameterValue(false)] bool bCheckVisiblity, [Optional, DefaultParameterValue("")] ref string strStringValue)
		{
			if(!Information.IsNothing(oW))
			{
				QuestionGroup oQG = oW.QuestionGroups[strQG];
				if(!Information.IsNothing(oQG))
				{
					Question oQ = oQG.Questions[strQ];
					return GetQuestionCurrentBackEndValue(oQ, bCheckVisiblity, ref strStringValue);
				}
			}
			return "";
		}

		//wrapper
		public string GetQuestionCurrentBackEndValue(VSAWrapping oWrap, string strQG, string strQ, [Optional, DefaultParameterValue(false)] bool bCheckVisiblity, [Optional, DefaultParameterValue("")] ref string strStringValue)
		{
			if(!Information.IsNothing(oWrap))
			{
				QuestionGroup oQG = oWrap.QuestionGroups[strQG];
				if(!Information.IsNothing(oQG))
				{
					Question oQ = oQG.Questions[strQ];
					return GetQuestionCurrentBackEndValue(oQ, bCheckVisiblity, ref strStringValue);
				}
			}
			return "";
		}
		//End wrapper

		public string GetQuestionCurrentBackEndValue(AGrilleApp oGrilleApp, string strQ, [Optional, DefaultParameterValue(false)] bool bCheckVisiblity, [Optional, DefaultParameterValue("")] ref string strStringValue)
		{
			// Requires a non-empty Questions collection before looking up the question by name;
			// otherwise it returns "".
			if(oGrilleApp != null)
			{
				if(oGrilleApp.Questions.Count > 0)
				{
					Question oQ = oGrilleApp.Questions[strQ];
					return GetQuestionCurrentBackEndValue(oQ, bCheckVisiblity, ref strStringValue);
				}
			}
			return "";
		}

		/// <summary>
		/// Core lookup that the other overloads call. The current answer is validated first, and
		/// strStringValue is always set to the backend name, even when visibility checking makes
		/// the return value "". With bCheckVisiblity, the name is returned only when the question
		/// is visible or marked SystemVisible in common logic.
		/// </summary>
		public string GetQuestionCurrentBackEndValue(Question oQ, [Optional, DefaultParameterValue(false)] bool bCheckVisiblity, [Optional, DefaultParameterValue("")] ref string strStringValue)
		{
			if(!Information.IsNothing(oQ))
			{
				ValidateCurrentAnswer(oQ);
				strStringValue = oQ.CurrentAnswerBackendName;
				if(bCheckVisiblity)
				{
					//If GP->CV is used (see Company Question logic) the Visible will be changed   but the Common Logic value should remain untouched.					
					if(oQ.Visible || oQ.CommonLogicValue == CommonLogicValues.SystemVisible)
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

		/// <summary>
		/// Starts from the window shape and, when a glass is given, replaces it with the glass
		/// shape. A visible "No" answer to "Lower Rectangle Pattern" then maps each arch-style
		/// shape to its paired shape, for example QtrSun to HalfEll. A null glass returns the
		/// window shape unchanged.
		/// </summary>
		private WindowTypes GetFENMEROGlassShape(Glass oGlass, AWindow window)
		{
			WindowTypes oLibWT = window.Shape;
			if(!Information.IsNothing(oGlass))
			{
				oLibWT = oGlass.GlassShape;

				Question oQ = oGlass.Questions["Lower Rectangle Pattern"];
				if(oQ != null && oQ.Visible && Strings.StrComp(oQ.CurrentStringValue, "No", Microsoft.VisualBasic.CompareMethod.Binary) == 0)
				{
					switch(oLibWT)
					{
						case WindowTypes.QtrSun:
							oLibWT = WindowTypes.HalfEll;
							break;
						case WindowTypes.RectArch:
							oLibWT = WindowTypes.SwtHrt;
							break;
						case WindowTypes.QtrSunketTop:
							oLibWT = WindowTypes.QtrEllKettop;
							break;
						case WindowTypes.QtrEll:
							oLibWT = WindowTypes.HalfCircl;
							break;
						case WindowTypes.FloretteArch:
							oLibWT = WindowTypes.FulFlorette;
							break;
						case WindowTypes.Angled45Arch:
							oLibWT = WindowTypes.FulAngle45;
							break;
						case WindowTypes.Angled60Arch:
							oLibWT = WindowTypes.FulAngle60;
							break;
					}
				}

				// This check runs after the mapping and can override it. A SwtHrt window whose
				// height is within 0.25 of half its width is treated as HalfCircl; for example,
				// width 48 and height 23.8 give |24 - 23.8| = 0.2.
				WindowTypes eScissorSunEquivShape = window.Shape;
				if(eScissorSunEquivShape == WindowTypes.SwtHrt)
				{
					float fTolerance = 0.25f;
					//Detect Slightly smaller than full height.
					if(Math.Abs(window.Width / 2f - window.Height) <= fTolerance)
						oLibWT = WindowTypes.HalfCircl;
				}
			}
			return oLibWT;
		}
		#endregion

		#region PerformTasks

		private void SetSpringlineBarSettings(ref JoineryInfo TempJI, Glass oGlass, AWindow window)
		{
			// The springline bar sits half a bar thickness inward, stored as a negative offset; a
			// 0.75 bar gives -0.375.
			TempJI.SpringlineBarOffset = -(window.Grilleapp.BarThickness / 2f);
			TempJI.LowerRectangleMinimumDLOLegHeight = 6; //Per 97992 -> 6.0f;
		}
		#endregion

		#endregion

	}
}
