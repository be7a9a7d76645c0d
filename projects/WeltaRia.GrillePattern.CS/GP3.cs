/*
 * Defines the settings types for the GP3 grille pattern and the code that prepares a JoineryInfo
 * for one glass. GetJoineryType starts from fixed defaults: double prairie, spacing and opening
 * size of 4, and surround trim when the application's GAI is 5. It then walks every glass in the
 * class's glass list to relabel, lock and read bar questions, and passes the result to
 * SetupSupportBars. SetupSupportBars uses GAI, the bar size and spacer answers, and the glass's
 * clear width to decide whether stub support bars are used. It writes that choice into both the
 * JoineryInfo and the glass's "Number Wide" question. The helpers at the top give point-to-point
 * length, the slope and intercept of a line, and point-to-line distance.
 */
using System;
using System.Diagnostics;
using Microsoft.VisualBasic;
using Microsoft.VisualBasic.CompilerServices;
using System.Collections.Generic;
namespace WeltaRia.GrillePattern
{
	public partial class GP3: clsGrillePattern
	{
		
#region "Declarations"
		/// <summary>
		/// Shared JoineryInfo slot of the pattern; GetJoineryType builds and returns its own local
		/// JoineryInfo rather than writing this field.
		/// </summary>
		public JoineryInfo JoineryI;
		public enum HorizontalBarOptions
		{
			Top_And_Bottom,
			Top_Only,
			Bottom_Only,
			None
		}
		/// <summary>
		/// The explicit values 0 and 5 fix the stored numbers, so code comparing raw integers must
		/// use 5, not 1, for the daylight-opening case.
		/// </summary>
		public enum InternalStartPointEnum
		{
			Based_From_Glass = 0,
			Based_From_DaylightOpening = 5
		}
		
		public enum VerticalBarOptions
		{
			Left_And_Right,
			Left_Only,
			Right_Only,
			None
		}
		public enum PatternTypes
		{
			Prairie = 0,
			DblPrairie = 5,
			Ladder = 10,
			Frank = 15
		}
		public enum BringThroughOptions
		{
			MustMatch = 0,
			CanDiffer = 5,
			MustMatchAnyGDT = 10
		}
		
		public enum SpokeOptionsEnum
		{
			NA,
			Draw1Spoke,
			AllowSpokeSelection
		}
		/// <summary>
		/// Perimeter has no explicit value, so it follows Prairie as 1, while PerimeterAroundUnits
		/// is fixed at 5.
		/// </summary>
		public enum StandardOptions
		{
			Prairie = 0,
			Perimeter,
			PerimeterAroundUnits = 5
		}
		public enum DivisionType
		{
			DaylightOpening,
			CenterLine
		}
		
		
		public enum ConstructionType
		{
			Miter = 0,
			LapSillThrough,
			LapHeadThrough,
			LapSideThrough
		}
		/// <summary>
		/// Based_From_Glass is 1 and Based_From_OS_Frame is 3, leaving 2 unnamed. SetupSupportBars
		/// picks a segment list only for the first two members, so SegList stays null for
		/// Based_From_OS_Frame.
		/// </summary>
		public enum DivisionStartPointEnum
		{
			Based_From_DaylightOpening,
			Based_From_Glass,
			Based_From_OS_Frame = 3
		}
		public enum FrankDivisionEndPoint
		{
			DLO = 0,
			CenterLine = 5
		}
		
		/// <summary>
		/// Numbering matches DivisionStartPointEnum for its first three members (0, 1, 3) and adds
		/// Based_From_True_DLO as 5.
		/// </summary>
		public enum FrankDivisionStartPoint
		{
			Based_From_DaylightOpening = 0,
			Based_From_Glass,
			Based_From_OS_Frame = 3,
			Based_From_True_DLO = 5
		}
		/// <summary>
		/// A new JoineryInfo starts at none, the zero value; SetupSupportBars switches it to
		/// HorizontalComponentsOnly only when stub supports fit.
		/// </summary>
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
		/// <summary>
		/// A new JoineryInfo keeps UnitHeight, the zero value, unless SetupSupportBars sets both
		/// horizontal and vertical division to BetweenPrairieBars.
		/// </summary>
		public enum SupportBarDivision
		{
			UnitHeight,
			ShortSide = 5,
			ExtQuarterCircleTallSide = 10,
			ExtQuarterEyebrowTallSideVisible = 11,
			ExtEyebrowShortSideVisible = 12,
			BetweenPrairieBars = 15
		}
		/// <summary>
		/// Members after None count up from 0, so Sill is 1 and OctagonHead is 7.
		/// </summary>
		public enum CSOrientation
		{
			None = 0,
			Sill,
			LeftSide,
			Head,
			RightSide,
			LeftStepHead,
			RightStepHead,
			OctagonHead
		}
		/// <summary>
		/// Per-component geometry record. It holds the source segment in general and typed line or
		/// radius form, the joinery and cut angles at each end, the end points and length, the
		/// outside and inside radii with their angles, and the overall bounding size and origin.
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

		public struct SupportBarCustomizationPerShape
		{
			public float HalfRoundAboveSpringline_SpringlineBarOffset;
			public float QuarterRoundAboveSpringline_SupportBarAdjust;
			public bool ExtendedQuarterShapes_DrawBothHorizontalSupports;
		}
		
		/// <summary>
		/// A new JoineryInfo starts at None; SetupSupportBars raises it to StubSupports only when
		/// the clear width exceeds the allowed board length.
		/// </summary>
		public enum SupportBarsValid
		{
			None,
			StubSupports = 5,
			FullSupports = 10,
			OptionalSupports = 15,
			MidBarSupport = 20
		}
		public enum CheckRailSetups
		{
			Vertical = 0,
			Horizontal,
			VerticalAndHorizontal,
			SelectperBar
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
		/// Per-side grille setup; JoineryInfo carries one each for exterior, interior and internal
		/// grilles.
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
		public struct RadiusBox
		{
			public Point StartPoint;
			public Point EndPoint;
		}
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
		/// One array per side. SetupSupportBars reads only the last entry of each array, and a null
		/// array leaves that side's offset at 0.
		/// </summary>
		public struct Offsets
		{
			public float[] HeadOffsets;
			public float[] LeftOffsets;
			public float[] RightOffsets;
			public float[] SillOffsets;
		}
		public struct FrankSetting
		{
			public float StandardFrankSize;
			public bool FrankSizeVisible;
			public FrankDivisionStartPoint FrankDivStartPoint;
			public FrankDivisionEndPoint FrankDivEndPoint;
			public FLWType StandardFrankType;
			public bool StandardFullVerticalBar;
			public bool StandardFullHorizontalBar;
			public bool ShowFrankType;
			public TopBarDivisionTypes SecondFrankBarDivisionPoint;
			public bool AllowExtraVerticalBars;
			public DivisionType ExtraBarDivisionType;
			public int StandardNumWide;
		}
		/// <summary>
		/// Counts per side, filled by GetLadderCount in SetupSupportBars and then passed on to
		/// GetOffsets.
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
		/// Full set of pattern rules for one glass, returned by GetJoineryType. It is a struct and
		/// so is copied on assignment, which is why SetupSupportBars takes it by ref to write its
		/// support-bar choices back.
		/// </summary>
		public struct JoineryInfo
		{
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
			public bool DOSizing;
			public float upperGlassVertOffset;
			public SpokeOptionsEnum SpokeOptions;
			public bool SplitSillBar;
			public bool SillSupport;
			public SupportBarOrientations SupportBarPurpose;
			public SupportBarDivision VerticalSupportBarDivision;
			public SupportBarDivision HorizontalSupportBarDivision;
			public SupportBarCustomizationPerShape SupportBarCustomization;
			public SupportBarsValid SupportBarsValid;
			public HorizontalBarOptions StandardHorzBars;
			public VerticalBarOptions StandardVertBars;
			public float StandardDOSize;
			public float StandardBarToBarSpacing;
			public LadderSegs standardLadders;
			public float StandardNumberOfSpokes;
			public PatternTypes PatternType;
			public bool LockMultiDLODivisionType;
			public bool CustomSpecifyValid;
			public FrankSetting FrankSettings;
			public BringThroughOptions BringThroughOption;
			public bool HeadSillIntersectionInvalid;
			public float CheckrailThickness;
			public CheckRailSetups CheckrailSetup;
			public bool HasCheckrail;
			public float InternalBarThickness_Checkrail;
		}
		public enum CenterValidTypes
		{
			Only_When_Both_are_Not = 0,
			Always
		}
		public enum FLWType
		{
			LitePattern13 = 0,
			LitePattern14 = 1,
			LitePattern12 = 5,
			Custom = 10
		}
		public enum TopBarDivisionTypes
		{
			TallPoint,
			ShortPoint = 5
		}
		public struct AnswerStructure
		{
			
			public string Name;
			public bool Visible;
			
			public float FloatValue;
		}
		
		/// <summary>
		/// Answers is an untyped ArrayList, so each item must be cast when it is read back.
		/// </summary>
		public struct QuestionStructure
		{
			
			public string Name;
			public QuestionTypes QuestionType;
			public bool Visible;
			
			public System.Collections.ArrayList Answers;
		}
		
		public struct QtsQuestionList
		{
			
			
			public System.Collections.ArrayList alQTS;
			
		}
		
#endregion
		
#region "Functions"


		
		/// <summary>
		/// Straight-line distance between two points by Pythagoras, narrowed from double to float.
		/// Example: (0,0) to (3,4) gives sqrt(9 + 16) = 5.
		/// </summary>
		private float CalcLength(float sx1, float sy1, float sx2, float sy2)
		{
			return (float) System.Convert.ToSingle(Math.Sqrt(Math.Pow((sx1-sx2),2) + Math.Pow((sy1-sy2),2))); 
			
		}
		
		/// <summary>
		/// Writes the slope m = dy/dx and intercept b = y - m·x of the line through two points into
		/// the ref arguments. Example: (1,2) and (3,6) give m = 4/2 = 2 and b = 2 - 2·1 = 0.
		/// Calculate_Perpendicular_Distance calls it only when the x ends differ by at least 0.001.
		/// </summary>
		private void Calculate_m_b(float sStartx, float sStarty, float sEndX, float sEndY, ref double dM, ref double dB)
		{
			try
			{
				dM = ((sStarty - sEndY) / (sStartx - sEndX)); //"slope"
				dB = (sStarty - dM * sStartx); //"y-intercept"
				
			}
			catch( Exception ex)
			{
			}
			
		}
		
		/// <summary>
		/// Distance from point (sX, sY) to the infinite line through the two end points, found as
		/// |y - m·x - b| / sqrt(m² + 1). Example: line (0,0)-(4,4) gives m = 1 and b = 0, so point
		/// (0,4) lies |4 - 0 - 0| / sqrt(2) ≈ 2.83 away.
		/// </summary>
		private double Calculate_Perpendicular_Distance(double dLineStartX, double dLineStartY, double dLineEndX, double dLineEndY, double sX, double sY)
		{
			
			double iRetVal = 0;
			double dM = 0;
			double dB = 0;
			// Ends that differ in x by less than 0.001 are treated as a vertical line, whose slope
			// would be infinite or huge. The distance is then just the horizontal gap to the
			// line's x.
			if(Math.Abs(dLineStartX - dLineEndX) < 0.001)
			{
				iRetVal = Math.Abs(sX - dLineStartX);
				
			}
			else
			{
				Calculate_m_b((float)dLineStartX, (float)dLineStartY, (float)dLineEndX, (float)dLineEndY, ref dM, ref dB);
				iRetVal = Math.Abs(sY - dM * sX - dB) / (Math.Sqrt((Math.Pow(dM, 2)) + 1));
				
			}
			
			return iRetVal;
			
		}
		
		/// <summary>
		/// Builds the JoineryInfo for oglass. Defaults are set first. Every glass in the class's
		/// glass list is then visited to rename two division answers, record whether its bar
		/// answers can place bars off centre, and lock the lite-count questions. The last glass
		/// then gets its bar daylight-opening questions shown or hidden from those records.
		/// SetupSupportBars runs last and so sees the finished defaults, including the division
		/// start and end points.
		/// </summary>
		private JoineryInfo GetJoineryType(Glass oglass)
		{
			List<bool> HoriBarVisible = new List<bool>();
			List<bool> VertBarVisible = new List<bool>();
			
			JoineryInfo tempJI = new JoineryInfo();
			Glass currentGlass;
			
			tempJI.BringThroughOption = BringThroughOptions.MustMatchAnyGDT;
			tempJI.PatternType = PatternTypes.DblPrairie;
			tempJI.StandardBarToBarSpacing = 4;
			tempJI.StandardDOSize=4;
			tempJI.StandardType =StandardOptions.Prairie ;
			// GAI 5 turns on a surround whose offset from the daylight opening and whose width are
			// all 0.34375 on head, sides and sill.
			if(Grilleapp.GAI == 5)
			{
				tempJI.SurroundSettings.HasSurround= true;
				
				tempJI.SurroundSettings.SurroundHeadOffsetfromDLO = (float)0.34375;
				tempJI.SurroundSettings.SurroundSideOffsetfromDLO = tempJI.SurroundSettings.SurroundHeadOffsetfromDLO;
				tempJI.SurroundSettings.SurroundSillOffsetfromDLO = tempJI.SurroundSettings.SurroundHeadOffsetfromDLO;
				
				tempJI.SurroundSettings.SurroundHeadWidth = tempJI.SurroundSettings.SurroundHeadOffsetfromDLO ;
				tempJI.SurroundSettings.SurroundSideWidth = tempJI.SurroundSettings.SurroundHeadOffsetfromDLO ;
				tempJI.SurroundSettings.SurroundSillWidth = tempJI.SurroundSettings.SurroundHeadOffsetfromDLO  ;
			}
			
			Question oQuestion;
			
			
			// Question edits go straight onto each glass; from the bar questions the loop only
			// reads answers into the two lists.
			foreach(Glass currentGlass2 in glass)
			{
				currentGlass = currentGlass2;
				currentGlass.Questions["Grille Division Type"].Answers["Typical"].DisplayName = "Standard Default Division";
				currentGlass.Questions["Grille Division Type"].Answers["Custom"].DisplayName = "Specify Division";
				
				// This section of code checks whether the user selects "Centered" or "None" in the horizontal bars
				
				// this is where the code looks for the horizontal bars question
				oQuestion = currentGlass.Questions["Horizontal Bars"];
				
				// A glass that lacks this question, or has no chosen answer, adds nothing to the
				// list, so the lists can be shorter than the glass count.
				if( (oQuestion != null) && (oQuestion.CurrentAnswer != null))
				{
				
					// if the horizontal bar question exists, the back end name of the current answer is checked
					string sCurrentAnswer = oQuestion.CurrentAnswer.BackendName;
						if(Operators.CompareString(sCurrentAnswer, "Centered", false) == 0 || Operators.CompareString(sCurrentAnswer, "None", false) == 0 )
						{
							//if the back end name is "Centered" or "None" - populate this list with FALSE
							HoriBarVisible.Add(false);
						}
						else
						{
							//otherwise there might be horizontal bars off center - populate this list with TRUE
							HoriBarVisible.Add(true);
						}
				}
				
				// Same check for the vertical bars
				oQuestion = currentGlass.Questions["Vertical Bars"];
				
				if( (oQuestion != null) && (oQuestion.CurrentAnswer != null))
				{
				
					string sCurrentAnswer = oQuestion.CurrentAnswer.BackendName;
						if(Operators.CompareString(sCurrentAnswer, "Centered", false) == 0 || Operators.CompareString(sCurrentAnswer, "None", false) == 0 )
						{
							VertBarVisible.Add(false);
						}
						else
						{
							VertBarVisible.Add(true);
						}
				}
				
				// This section marks the division quantity questions as debug only and locks them
				oQuestion = currentGlass.Questions["Number of Lites"];
				
				if(oQuestion != null)
				{
					// The Contains check keeps the prefix from stacking when this method runs
					// again on the same glass.
					if(oQuestion.DisplayName.Contains("Debug Only: ") == false)
					{
						oQuestion.DisplayName = "Debug Only: " + oQuestion.DisplayName;
					}
					oQuestion.Locked = true;
					oQuestion.CommonLocked = CommonLock.OnEdit;
				}
				
				
				oQuestion = currentGlass.Questions["Number of Rectangle Lites"];
				
				if(oQuestion != null)
				{
					if(oQuestion.DisplayName.Contains("Debug Only: ") == false)
					{
						oQuestion.DisplayName = "Debug Only: " + oQuestion.DisplayName;
					}
					oQuestion.Locked = true;
					oQuestion.CommonLocked = CommonLock.OnEdit;
				}
				
				oQuestion = currentGlass.Questions["Number of Radius Lites"];
				if(oQuestion != null)
				{
					if(oQuestion.DisplayName.Contains("Debug Only: ") == false)
					{
						oQuestion.DisplayName = "Debug Only: " + oQuestion.DisplayName;
					}
					oQuestion.Locked = true;
					oQuestion.CommonLocked = CommonLock.OnEdit;
				}
				
			}
			
			// Only the last glass in the list has its two bar daylight-opening questions shown or
			// hidden.
			currentGlass = glass[glass.Count - 1];
			if(currentGlass != null)
			{
				// this section of code just makes the "Horizontal Bar Daylight Opening"
				// not visible if every glass has the "centered" or "none" bar option
				oQuestion = currentGlass.Questions["Horizontal Bar Daylight Opening"];
				
				if(oQuestion != null)
				{
					bool tempSwitch = false;
					if(HoriBarVisible != null)
					{
						// OR over the list: the question is shown if any glass may have off-centre
						// bars. Example: [false, true, false] gives true. An empty list leaves
						// tempSwitch false and hides the question.
						foreach( bool switchValue2 in HoriBarVisible)
						{
							bool switchValue = switchValue2;
							tempSwitch = switchValue | tempSwitch;
						}
						// This is the section of code that turns the Hor Bar DLO Visibility On or OFF
						oQuestion.Visible = tempSwitch;
					}
					
					
				}
				
				// this section of code just makes the "Vertical Bar Daylight Opening"
				// not visible if every glass has the "centered" or "none" bar option
				oQuestion = currentGlass.Questions["Vertical Bar Daylight Opening"];
				if(oQuestion != null)
				{
					bool tempSwitch = false;
					if(VertBarVisible != null)
					{
						
						foreach( bool switchValue2 in VertBarVisible)
						{
							bool switchValue = switchValue2;
							tempSwitch = switchValue | tempSwitch;
						}
						// This is the section of code that turns the Ver Bar DLO Visibility On or OFF
						oQuestion.Visible = tempSwitch;
					}
					
				}
			}
			
			// The minimum daylight opening comes from the application's MinDistance.
			tempJI.MinDaylightOpening = Grilleapp.MinDistance;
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
			return null;
		}
		
		private object CustomizePreviousBars(Glass oglass, Window window, GrilleBarList DefaultPrevGBs, JoineryInfo JoineryI)
		{
			return null;
		}
		
		/// <summary>
		/// Decides whether stub support bars fit this glass. Only GAI 10 and 15 make supports a
		/// candidate. For those values, the clear width minus the side offsets and one bar
		/// thickness must exceed the board length of 48 or 68 before supports are chosen. The
		/// outcome sets the support-bar fields in tempJI, sets "Number Wide" to 1 (hidden) or 0
		/// (visible), and can request a single spoke for wide arched glass.
		/// </summary>
		private void SetupSupportBars(ref JoineryInfo tempJI, Glass oGlass, AWindow Window)
		{
			SegmentList SegList = null;
			
			float tempfloat = 0;
			float tempfloat2 = 0;
			LadderSegs ladder = new LadderSegs();
			float minLeftOffset = 0;
			float minRightOffset = 0;
			Offsets offsets = new Offsets();
			double[] tempoffset = null;
			bool RadiusShape = false;
			
			
			bool defualtIsSurround = false;
			float ClearSupportBarLength = 48; // default board size, can be overwritten by special conditions
			RadiusShape = false;
			
			
			
			// Determine if Support Bars are Valid...
			Question tempQuestion;
			
			if(!(Window == null) && Window.Grilleapp !=null)
			{
				
				// Any other GAI leaves defualtIsSurround false, so no support bars are considered
				// and the board length stays at 48.
				switch(Window.Grilleapp.GAI)
				{
					// GAI 10 makes supports a candidate; a bar size whose backend name contains
					// "Profile" raises the board length to 68.
					case 10:
						defualtIsSurround = true;
						tempQuestion = Window.Grilleapp.Questions["Bar Size"];
						if((tempQuestion != null) && (tempQuestion.CurrentAnswer != null))
						{
							if(tempQuestion.CurrentAnswer.BackendName.Contains("Profile"))
							{
								ClearSupportBarLength = 68;
							}
						}
						
						break;
					// GAI 15 starts at 68, drops supports when internal spacers are "None", and
					// goes back to 48 for a bar size containing "5/8". The two checks are
					// independent, so the length change still applies when supports are dropped.
					case 15:
						
						defualtIsSurround = true;
						
						ClearSupportBarLength = 68;

						tempQuestion = Window.Grilleapp.Questions["Internal Spacers"];
						if((tempQuestion != null) && (tempQuestion.CurrentAnswer != null))
						{
							
							if (Operators.CompareString(tempQuestion.CurrentAnswer.BackendName, "None", false) == 0)
							{
								defualtIsSurround = false;
							}
						}
						
						tempQuestion = Window.Grilleapp.Questions["Bar Size"];
						if((tempQuestion != null) && (tempQuestion.CurrentAnswer != null))
						{
							if(tempQuestion.CurrentAnswer.BackendName.Contains("5/8") == true)
							{
								ClearSupportBarLength = 48;
							}
						}
						
						break;
				}
				
				
			}
			
			if(defualtIsSurround == true)
			{
				// Arch shapes wider than 30 are flagged before the fit test, so a single spoke can
				// be requested at the end if supports do not fit.
				switch(oGlass.GlassShape)
				{
					case WindowTypes.Follow_Points_with_Arch:
					case WindowTypes.Clipped_corners_with_Arch:
						if(oGlass.Width > 30) // only when the glass is wider than 30 inches
						{
							RadiusShape = true;
						}
						break;
				}
				
				// The flag is cleared here and set again only by the width test below, so passing
				// the GAI checks alone never turns on supports.
				defualtIsSurround = false;
				
				if(!(oGlass == null))
				{
					
					
					// GetJoineryType never sets DivisionStartPoint, so on that path it is
					// Based_From_DaylightOpening (0) and the daylight-opening segments are used.
					switch(tempJI.DivisionStartPoint)
					{
						case DivisionStartPointEnum.Based_From_DaylightOpening: 
							SegList = oGlass.DOSegments;
							break;
						case DivisionStartPointEnum.Based_From_Glass: 
							SegList = oGlass.GlassSegments;
							break;
					}
					
					// Calculate the space available for the support bar - Take the Clear Opening and Subtract space required by the standard Intersections
					
					GetDOWidth(oGlass, Window, ref tempfloat, ref tempfloat2, ref tempJI);
					
					// GetOffsets takes the ladder counts as input, so they must be filled in
					// first.
					GetLadderCount(oGlass, ref ladder);
					GetOffsets(oGlass, SegList, ladder, tempJI.DivisionStartPoint, tempJI.DivisionEndPoint, ref offsets, ref tempoffset);
					
					
					//This section assumes that if the segment has multiple offsets we need to use the longest one
					if(!(offsets.LeftOffsets == null))
					{
						//get longest
						minLeftOffset = offsets.LeftOffsets[offsets.LeftOffsets.Length - 1];
					}
					
					// As on the left, the last entry of the array is taken; a null array leaves
					// this side at 0.
					if(!(offsets.RightOffsets == null))
					{
						//get longest
						minRightOffset = offsets.RightOffsets[offsets.RightOffsets.Length - 1];
					}
					// The shape of the glass can take the side offsets from the head offsets
					switch(oGlass.GlassShape)
					{
						// Round and arch-boxed shapes take the head's last offset for both sides,
						// replacing any side offsets read above.
						case WindowTypes.Full_Circle:
						case WindowTypes.Follow_Points_with_Arch:
						case WindowTypes.ArchProfileWithRectangle:
						case WindowTypes.ExtendedQuarterCircleProfileBox:
						case WindowTypes.RectangleRadiusBoxed:
							if(!(offsets.HeadOffsets == null))
							{
								//get longest
								minLeftOffset = offsets.HeadOffsets[offsets.HeadOffsets.Length - 1];
								minRightOffset = offsets.HeadOffsets[offsets.HeadOffsets.Length - 1];
							}
							break;
						// For these shapes only one side is replaced: inside-facing glass takes
						// the head offset on the left, and outside-facing glass takes it on the
						// right.
						case WindowTypes.Follow_Points:
						case WindowTypes.Clipped_Corners:
						case WindowTypes.Four_Point_Variable_Radius_Head:
						case WindowTypes.IOctagon_Tee_Shape:
							switch(oGlass.GlassFacing)
							{
								case FacingTypes.Inside:
									if(!(offsets.HeadOffsets == null))
									{
										//get longest
										minLeftOffset = offsets.HeadOffsets[offsets.HeadOffsets.Length - 1];
									}
									break;
								case FacingTypes.Outside:
									if(!(offsets.HeadOffsets == null))
									{
										//get longest
										minRightOffset = offsets.HeadOffsets[offsets.HeadOffsets.Length - 1];
									}
									break;
							}
							
							break;
					}
					
					//calculate clear width minus offsets and bar size
					float supportBarWidth = tempfloat2 - System.Math.Abs(minLeftOffset) - System.Math.Abs(minRightOffset) - Window.Grilleapp.BarThickness;
					// The clear width is the second value from GetDOWidth, and the offsets are
					// taken as absolute values. Example: a clear width of 60 with side offsets 2
					// and -2 and a bar thickness of 0.75 leaves 55.25, which passes a 48 board but
					// fails a 68 one.
					if(supportBarWidth > ClearSupportBarLength)
					{
						defualtIsSurround = true;
					}
				}
				
			}
			
			// "Number Wide" is reset to the "0" answer on every call, so a glass that no longer
			// fits supports goes back to 0.
			tempQuestion = oGlass.Questions["Number Wide"];
			if(!(tempQuestion == null))
			{
				tempQuestion.CurrentAnswer = tempQuestion.Answers["0"];//set wide count to 0
				
				// When supports fit, they are horizontal stub components divided between prairie
				// bars, and the wide count is forced to 1 and hidden.
				if(defualtIsSurround == true)
				{
					tempJI.SupportBarPurpose = SupportBarOrientations.HorizontalComponentsOnly;
					
					tempJI.SupportBarsValid = SupportBarsValid.StubSupports;
					
					tempJI.HorizontalSupportBarDivision = SupportBarDivision.BetweenPrairieBars;
					tempJI.VerticalSupportBarDivision =  SupportBarDivision.BetweenPrairieBars;
					
					tempQuestion.CurrentAnswer = tempQuestion.Answers["1"];
					tempQuestion.Visible = false;
					
					
				}
				else
				{
					tempQuestion.Visible = true;
				}
			}
			
			// A wide arched glass that failed the width test gets one spoke instead of support
			// bars.
			if(RadiusShape == true && defualtIsSurround == false)
			{
				tempJI.SpokeOptions = SpokeOptionsEnum.Draw1Spoke;
			}
		}
		
		#endregion
	}
}
