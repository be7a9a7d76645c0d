/*
 * Holds the settings types for the GP12 grille pattern as nested structs and enums, plus a few
 * line-geometry helpers. GetJoineryType builds a fresh JoineryInfo, picks tri-corner and
 * corner-spoke choices from Grilleapp.GAI, and sets surround and offset values for GAI 5. It then
 * prefixes and locks four lite-count questions on every Glass in the glass collection. Because
 * these settings are value-type structs, callers work on copies. Several private methods return
 * defaults without reading their arguments.
 */
using System;
using System.Collections;
using System.Runtime.CompilerServices;
using System.Runtime.InteropServices;
using System.Windows.Forms;
using Microsoft.VisualBasic.CompilerServices;
using ZALDETIA.Ambler.Core;
using WeltaRia.BusinessLogic;
using WeltaRia.GrillePattern;
using WeltaRia.Interface.QTS;
using WeltaRia.ParaObjectCollection;
using WeltaRia.WindowFormObjects;
using Core = WeltaRia.Core;

namespace WeltaRia.GrillePattern
{
	public partial class GP12 : clsGrillePattern
	{
		/// <summary>
		/// A value type, so a copy of JoineryInfo carries its own copy of these hub values.
		/// Changing the copy leaves the source untouched.
		/// </summary>
		public struct SolidHubSettings
		{
			public bool SolidHubValid;
			public float SolidHubOffsetFromDO;
			public float SolidHubXOffsetFromDO;
			public float SolidHubRadius;
			public bool SolidHubEqualDO;
		}

		/// <summary>
		/// Offsets and widths are paired per edge (sill, side, head). GetJoineryType fills all six
		/// with one value when GAI is 5.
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
		/// Nested by value in JoineryInfo.TDLSettings, so a fresh JoineryInfo starts with
		/// HasTDLGlass false and both offsets zero.
		/// </summary>
		public struct TDLSettingsStructure
		{
			public bool HasTDLGlass;
			public float TDLGlassOffsetfromGlass;
			public float TDLGlassOffsetfromCLGrille;
		}

		/// <summary>
		/// Aggregates every joinery and layout choice for a pattern. It embeds other structs by
		/// value (surround, solid hub, TDL, three baseGrilleStructure), so assigning or returning
		/// it copies the whole tree except the reference-type members such as Glass and
		/// GrilleBarList.
		/// </summary>
		public struct JoineryInfo
		{
			public DivisionType DivisionType;
			public DivisionStartPointEnum DivisionStartPoint;
			public PatternConfiguration PatternConfig;
			public HorizontalDivisionType HorizontalDivisionType;
			public RadiusDivisionType RadiusDivisionType;
			public AdditionalRadiusDivisionType MultipleRadiusDivisionType;
			public float MultipleRadiusStemWidth;
			public HorizontalDivisionReference HorizontalDivisionReference;
			public SpokeAngleType SpokeAngleType;
			public bool SpecifySpokeAngle;
			public float SpecifyMinSpokeAngle;
			public float SpecifyMaxSpokeAngle;
			public bool SpecifySpokeAngleBelowCorner;
			public SpokeJoinery SpokeJoinery;
			public TriCornerAboveCornerBehavior FlankerSpokeValidationBehavior;
			public float MinimumFlankerVertical;
			public float MinimumSpokeAngle;
			public float MinimumFlankerVertical_fromHorizontalNotch;
			public int MaxNumberOfRadiusBars;
			public float RadiusSpecifiedValue;
			public CornerSpokeIntersectionType CornerSpokeIntersection;
			public TriCornerConstruction TriCornerType;
			public float InternalBarThickness;
			public bool InternalDrawn2InsideSpacer;
			public float InternalInsideSpacerOffset;
			public InternalStartPointEnum InternalSpacerOffsetPoint;
			public baseGrilleStructure ExteriorGrilles;
			public baseGrilleStructure InteriorGrilles;
			public baseGrilleStructure InternalGrilles;
			public float LightSpeedHeightOffset;
			public float LightSpeedWidthOffset;
			public WideHighReference WideHighReference;
			public SurroundSettings SurroundSettings;
			public bool CenterVerticalContinuous;
			public bool CustomSpecifyValid;
			public RoundEnum CustomSpecifyRounding;
			public CustomSpecifyDirections CustomSpecifyDirectionApplicable;
			public bool RoundBarXLocationsfromGlass;
			public bool RoundBarYLocationsfromGlass;
			public float RoundBarLocationsTolerance;
			public bool ReorderGlass;
			public bool UnlockLowerPattern;
			public bool TwoWideVisible;
			public PatternType Patterntype;
			public bool BorderValid;
			public float BorderSize;
			public float DefaultBorderSize;
			public bool SplitHubValid;
			public bool ClosedHubValid;
			public bool TopHorizontalLadderValid;
			public SolidHubSettings SolidHubSettings;
			public bool LockMultiDLODivisionType;
			public BringThroughOptions BringThroughOption;
			public bool MatchTopEdgeDLO;
			public float MatchDLOOffset;
			public VerticalAlignmentOptions VerticalAlignment;
			public SpokeDefaultOptions SpokeDefaulting;
			public bool TESTINGCustomSpecify;
			public TDLSettingsStructure TDLSettings;
			/// <summary>
			/// These readonly fields can only be set in a constructor, and JoineryInfo declares
			/// none. After new JoineryInfo() they stay at 0, CheckRailSetups.Vertical and false.
			/// </summary>
			public readonly float CheckrailThickness;
			public readonly CheckRailSetups CheckrailSetup;
			public readonly bool HasCheckrail;
			public readonly float InternalBarThickness_Checkrail;
		}

		public enum HorizontalDivisionType
		{
			EqualDivisionfromCenter,
			EqualDivisionfromSide,
			EqualDivisionfromCenterofSpoke
		}

		public enum AdditionalRadiusDivisionType
		{
			ParallelHead,
			EqualDivision
		}

		public enum HorizontalDivisionReference
		{
			NumberHigh_At_Center,
			NumberHigh_At_Side,
			NumberHighByRectangle
		}

		/// <summary>
		/// The values are explicit and out of declaration order. The zero value, and so the
		/// default, is EqualArchLengthsFromCorner, not the first member listed.
		/// </summary>
		public enum SpokeAngleType
		{
			EqualArchLengths = 2,
			EqualArchLengthsFromCorner = 0,
			ProportionedAngles = 0xF
		}

		public enum DivisionType
		{
			Equal_Daylights,
			Equal_CenterLines
		}

		public enum CornerSpokeIntersectionType
		{
			Centered,
			AboveCorner,
			BelowCorner
		}

		/// <summary>
		/// The zero value here is Glass, while DivisionStartPointEnum puts Daylight_Opening at
		/// zero. A numeric cast between the two enums does not keep the member name.
		/// </summary>
		public enum InternalStartPointEnum
		{
			Glass = 0,
			Daylight_Opening = 0x5
		}

		/// <summary>
		/// Standard through SolidHub take 0 to 4, and the rest have gapped values (10, 15, 20, 25).
		/// Any code that compares or stores these as integers must use those exact numbers.
		/// </summary>
		public enum PatternConfiguration
		{
			Standard,
			VerticalsEndAtHorizontal,
			Ladder,
			ClosedHub,
			SolidHub,
			Border = 0xA,
			TopHorzLadder = 0xF,
			SplitHub = 0x14,
			Ladder_Prairie = 25
		}

		/// <summary>
		/// Tri_Corner is 0 and the three members after HeadSideMitered_SpokeLappedToSide count on
		/// from 3, giving 4, 5 and 6.
		/// </summary>
		public enum TriCornerConstruction
		{
			Tri_Corner,
			HeadSideMitered_SpokeLappedToSide = 3,
			HeadSideMitered_SpokeLappedToHead,
			HeadSideMitered_SpokeMiteredToCenter,
			SideSpokeMitered_HeadLappedToSpoke
		}

		/// <summary>
		/// Arrayed_To_Center follows Array = 2, so it is 3. StandardSpoke, the default, is 0.
		/// </summary>
		public enum SpokeJoinery
		{
			StandardSpoke,
			Array = 2,
			Arrayed_To_Center
		}

		public enum TriCornerAboveCornerBehavior
		{
			OverrideFlankerPA,
			DropRadius = 5
		}

		public enum RadiusDivisionType
		{
			EqualDivisionfromCenter,
			RadiusSpecified,
			FollowVertDaylightOpening,
			EqualDivisionfromCenter_1stLightHalfHeight
		}

		public enum RoundEnum
		{
			RoundAllValues,
			OnlyRoundUnchangedValues,
			NoRound
		}

		public enum CustomSpecifyDirections
		{
			LeftToRight_BottomToTop_Only,
			LeftToRight_TopToBottom_Only,
			All
		}

		public enum PatternType
		{
			Normal,
			Border = 5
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

		/// <summary>
		/// Daylight_Opening is 0, so a default baseGrilleStructure.CopingStartPoint or
		/// JoineryInfo.DivisionStartPoint means Daylight_Opening.
		/// </summary>
		public enum DivisionStartPointEnum
		{
			Daylight_Opening,
			Glass
		}

		public enum WideHighReference
		{
			Daylight_Opening,
			Number_Of_Bars
		}

		public enum ConstructionType
		{
			Miter,
			LapSillThrough,
			LapHeadThrough,
			LapSideThrough
		}

		public enum SpokeDefaultOptions
		{
			MatchNumberWide,
			Always3forLadder_Border
		}

		public enum VerticalAlignmentOptions
		{
			Standard_True_Alignment,
			Adjusted_Alignment_For_Non_Symmetrical_Alignment = 5
		}

		public enum BringThroughOptions
		{
			MustMatch,
			HorizontalVaries,
			VerticalVaries
		}

		public enum CheckRailSetups
		{
			Vertical,
			Horizontal,
			VerticalAndHorizontal,
			SelectperBar
		}

		public struct AnswerStructure
		{
			public string Name;
			public bool Visible;
			public float FloatValue;
		}

		/// <summary>
		/// One instance per grille layer: exterior, interior and internal in JoineryInfo. The Glass
		/// and GBList members are references, so copies of this struct share them.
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
		}

		/// <summary>
		/// Describes one component segment with both line and radius data. Which fields are
		/// meaningful depends on whether LineSeg or RadSeg applies.
		/// </summary>
		public struct CompSegment
		{
			public SegmentList SegList;
			public ISegment Seg;
			public CSOrientation Orientation;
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

		/// <summary>
		/// The per-edge O and T floats sit alongside one ConstructionType per edge and shape. Every
		/// ConstructionType field defaults to Miter, the zero member.
		/// </summary>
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
			public ConstructionType RectSill;
			public ConstructionType RectHead;
			public ConstructionType PolyPointHead;
			public ConstructionType PolyPointSill;
			public ConstructionType PolyTrapSSide;
			public ConstructionType PolyTrapTSide;
			public ConstructionType PolyClipHead;
			public ConstructionType PolyParaSill;
			public ConstructionType PolyParaHead;
			public ConstructionType RadSill;
			public ConstructionType RadEyeSill;
			public ConstructionType RadQEyeTSide;
			public ConstructionType RadExtEyeSide;
			public ConstructionType RadGothicHead;
		}

		/// <summary>
		/// Wraps a single ArrayList reference. Copying the struct shares the same list.
		/// </summary>
		public struct QtsQuestionList
		{
			public ArrayList alQTS;
		}

		/// <summary>
		/// Answers is an untyped ArrayList, so readers must cast each element.
		/// </summary>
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
		/// A struct field, so assigning a returned JoineryInfo copies it in. Later changes to that
		/// copy do not reach this field.
		/// </summary>
		private JoineryInfo JoineryI;

		/// <summary>
		/// Euclidean distance between two points. For example, (0,0) to (3,4) gives sqrt(9+16) = 5.
		/// </summary>
		private float CalcLength(float sx1, float sy1, float sx2, float sy2)
		{
			return (float)Math.Sqrt(
				Math.Pow((double)(sx1 - sx2), 2) +
				Math.Pow((double)(sy1 - sy2), 2));
		}

		/// <summary>
		/// Fills slope dM and intercept dB of the line through two points, with y = dM*x + dB. For
		/// (0,0) and (2,2), dM is 1 and dB is 0.
		/// </summary>
		private void Calculate_m_b(float sStartx, float sStarty, float sEndX, float sEndY, ref double dM, ref double dB)
		{
			try
			{
				// The subtraction and division run in float before widening to double, so the
				// slope carries float precision.
				dM = (double)((sStarty - sEndY) / (sStartx - sEndX));
				dB = sStarty - dM * sStartx;
			}
			catch (Exception ex)
			{
				ProjectData.SetProjectError(ex);
				ProjectData.ClearProjectError();
			}
		}

		/// <summary>
		/// Returns the shortest distance from point (sX,sY) to the infinite line through the two
		/// given points.
		/// </summary>
		private double Calculate_Perpendicular_Distance(double dLineStartX, double dLineStartY, double dLineEndX, double dLineEndY, double sX, double sY)
		{
			double num = default(double);
			double dist = default(double);
			// Near-vertical lines, within 0.001 in X, are treated as vertical, so the distance is
			// just the X gap. This keeps a huge or infinite slope out of the formula below.
			if (Math.Abs(dLineStartX - dLineEndX) < 0.001)
				dist = Math.Abs(sX - dLineStartX);
			else
			{
				// dist temporarily holds the slope and num the intercept. The arguments are
				// narrowed to float for the call.
				Calculate_m_b((float)dLineStartX, (float)dLineStartY,
					(float)dLineEndX, (float)dLineEndY, ref dist, ref num);
				// Uses |y - m*x - b| / sqrt(m^2 + 1). For the line (0,0)-(2,2) and point (2,0): |0
				// - 2 - 0| / sqrt(2) is about 1.414.
				dist =
					Math.Abs((sY - dist * sX - num))
					/ Math.Sqrt(Math.Pow(dist, 2.0) + 1.0);
			}

			return dist;
		}

		private void GetCompanyMaximums(Glass oGlass, ref float NumberWide, ref float NumberHigh, ref float NumberOfRadiusBars) { }

		/// <summary>
		/// Builds a new JoineryInfo on every call rather than reading the JoineryI field. As a side
		/// effect it edits questions on each Glass in glass.
		/// </summary>
		public JoineryInfo GetJoineryType(Glass oGlass)
		{
			// This tri-corner value stays for any GAI other than 5, 10, 15 or 20. In that case
			// CornerSpokeIntersection also stays at its default, Centered.
			JoineryInfo jI = new JoineryInfo()
			{
				TriCornerType = TriCornerConstruction.HeadSideMitered_SpokeLappedToHead
			};

			switch (Grilleapp.GAI)
            {
				case 5:
					jI.TriCornerType = TriCornerConstruction.Tri_Corner;
					jI.CornerSpokeIntersection = CornerSpokeIntersectionType.Centered;
					break;
				case 10:
					jI.TriCornerType = TriCornerConstruction.HeadSideMitered_SpokeLappedToSide;
					jI.CornerSpokeIntersection = CornerSpokeIntersectionType.BelowCorner;
					break;
				case 15:
					jI.TriCornerType = TriCornerConstruction.Tri_Corner;
					jI.CornerSpokeIntersection = CornerSpokeIntersectionType.Centered;
					break;
				// Two assignments follow in this case; the later one leaves BelowCorner as the
				// result.
				case 20:
					jI.TriCornerType = TriCornerConstruction.HeadSideMitered_SpokeMiteredToCenter;
					jI.CornerSpokeIntersection = CornerSpokeIntersectionType.Centered;
					jI.CornerSpokeIntersection = CornerSpokeIntersectionType.BelowCorner;
					break;
            }

			// Set for every GAI value, including those not matched by the switch.
			jI.CustomSpecifyValid = true;

			// Only GAI 5 gets a surround. For other values, SurroundSettings keeps HasSurround
			// false and zero offsets and widths.
			if (Grilleapp.GAI == 5)
			{
				jI.SurroundSettings = new SurroundSettings()
				{
					HasSurround = true
				};

				// The chained assignment gives all six surround values and both LightSpeed offsets
				// the same number.
				jI.SurroundSettings.SurroundHeadOffsetfromDLO =
					jI.SurroundSettings.SurroundSideOffsetfromDLO =
					jI.SurroundSettings.SurroundSillOffsetfromDLO =
					jI.SurroundSettings.SurroundHeadWidth =
					jI.SurroundSettings.SurroundSideWidth =
					jI.SurroundSettings.SurroundSillWidth =
					jI.LightSpeedHeightOffset =
					jI.LightSpeedWidthOffset =
						0.34375f;
			}

			// Each of the four named lite-count questions gets the same treatment when present:
			// prefix the display name once, then lock it both locally and in common. A missing
			// question returns null here and is skipped.
			foreach (Glass g in glass)
			{
				string text = "Debug Only: ";
				Question question = g.Questions["Number of Lites"];
				if (question != null)
				{
					// The Contains check keeps repeated calls from stacking the prefix on the
					// display name.
					if (!question.DisplayName.Contains(text))
						question.DisplayName = text + question.DisplayName;

					question.Locked = true;
					question.CommonLocked = CommonLock.Locked;
				}

				question = g.Questions["Number of Rectangle Lites"];
				if (question != null)
				{
					if (!question.DisplayName.Contains(text))
						question.DisplayName = text + question.DisplayName;

					question.Locked = true;
					question.CommonLocked = CommonLock.Locked;
				}

				question = g.Questions["Number of Radius Lites"];
				if (question != null)
				{
					if (!question.DisplayName.Contains(text))
						question.DisplayName = text + question.DisplayName;

					question.Locked = true;
					question.CommonLocked = CommonLock.Locked;
				}

				question = g.Questions["Number of Spider Lites"];
				if (question != null)
				{
					if (!question.DisplayName.Contains(text))
						question.DisplayName = text + question.DisplayName;

					question.Locked = true;
					question.CommonLocked = CommonLock.Locked;
				}
			}

			return jI;
		}

		/// <summary>
		/// Returns false (the bool default) and leaves every ref argument, including PatternConfig,
		/// unchanged.
		/// </summary>
		private bool SetRenaissanceStandards(Glass oGlass, ref int NumWide, ref int NumHigh, ref int NumRadius, ref int NumSpokes, [Optional, DefaultParameterValue(PatternConfiguration.Standard)] ref PatternConfiguration PatternConfig)
		{
			bool flag = default(bool);
			return flag;
		}

		private void ValidateGAIandGlass(ref bool[] Valid) { }

		private void SetCompanyDefaults(Glass oGlass) { }

		/// <summary>
		/// Returns null without using the window or glass order.
		/// </summary>
		private object CustomReorderGlass(Window window, GlassList CurrentGlassOrder)
		{
			object result = default;
			return result;
		}

		/// <summary>
		/// Returns null. The JoineryI parameter is a copy and shadows the class field of the same
		/// name.
		/// </summary>
		private object CustomizePreviousBars(
			Glass oglass,
			Window window,
			GrilleBarList DefaultPrevGBs,
			JoineryInfo JoineryI)
		{
			object result = default;
			return result;
		}

		/// <summary>
		/// Has an empty body, so FlankerPA and JoineryI come back as passed in.
		/// </summary>
		private void CustomizeFlankerSpokeAngle(
			ref double FlankerPA,
			float sXCoord, float sYCoord,
			float sGrilleRadius, Glass oGlass,
			ref JoineryInfo JoineryI)
		{
		}

		/// <summary>
		/// Returns null for any pair of questions.
		/// </summary>
		private object CustomerSpecificQuestionChangeLogic(
			Question changedquestion,
			Question origquestion)
		{
			object result = default;
			return result;
		}
	}
}
