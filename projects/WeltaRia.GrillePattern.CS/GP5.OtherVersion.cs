/*
 * GP5 is a grille pattern derived from clsGrillePattern that supplies fixed answers to its pattern
 * hooks. GetStandardNum reports a single standard count of 5 wide by 5 high, and GetJoineryType
 * returns joinery settings in which only the ladder type is set. The other hooks do nothing or
 * return null. The nested structs and enums describe joinery, segment geometry, surrounds, TDL
 * glass and question lists, and they are all value types except the ArrayList and reference fields
 * they hold.
 */
using System.Collections;

namespace WeltaRia.GrillePattern
{
	public class GP5 : clsGrillePattern
	{
		private string HorizontalBars;
		private string VerticalBars;
		private JoineryInfo JoineryI;

		/// <summary>
		/// Whatever GlassNum is, both arrays are replaced with new one-element arrays, so any
		/// arrays the caller passed in are dropped. LadderCount and both bar strings are left
		/// unchanged, and the result is always true. For example, with GlassNum 3 the caller gets
		/// StdNumWide {5} and StdNumHigh {5}.
		/// </summary>
		private bool GetStandardNum(int GlassNum, ref int[] StdNumWide, ref int[] StdNumHigh, ref LadderSegs LadderCount, ref string HorizontalBars, ref string VerticalBars)
		{
			bool Results = false;

			// Allocating here rather than writing into the incoming arrays means a null or
			// zero-length array from the caller causes no index error.
			StdNumWide = new int[1];
			StdNumHigh = new int[1];
			
			StdNumWide[0] = 5;
			StdNumHigh[0] = 5;

			Results = true;

			return Results;
		}

		/// <summary>
		/// The glass argument is not read. The result is a fresh struct in which every field except
		/// LadderType keeps its default, such as false, 0 or null. The local variable hides the
		/// class field of the same name, so the field is not changed here.
		/// </summary>
		private JoineryInfo GetJoineryType(Glass oGlassRef)
		{
			JoineryInfo JoineryI = new JoineryInfo();

			// Ladder is 0, which is also the default value of the field, so the stored value is
			// the same with or without this line.
			JoineryI.LadderType = LadderType.Ladder;

			return JoineryI;
		}

		private void ValidateGAIandGlass(ref bool[] Valid)
		{

		}

		private void SetCompanyDefaults(Glass oGlass)
		{ 

		}
		/// <summary>
		/// Use this procedure to reorder the default Glass order as required.
		/// </summary>
		private object CustomReorderGlass(Window window, GlassList CurrentGlassOrder)
		{
			// Returns null whatever window and glass order are passed in.
			return null;
		}

		private object CustomizePreviousBars(Glass oglass, Window window, GrilleBarList DefaultPrevGBs, JoineryInfo JoineryI)
		{
			// Returns null and ignores all four arguments.
			return null;
		}

		/// <summary>
		/// The four limits are passed by value, so even assigning them here could not return new
		/// limits to the caller; only the null return value leaves the method.
		/// </summary>
		private object GetCompanyMinMaximums(Glass oGlass, float sMinWide, float sMaxWide, float sMinHigh,  float sMaxHigh)
		{
			return null;
		}
		#region Structures
		/// <summary>
		/// Holds one answer's name, its visibility and a single float value.
		/// </summary>
		public struct AnswerStructure
		{
			public string Name;
			public bool Visible;
			public float FloatValue;
		}
		public enum CSOrientation
		{
			None			=	0,
			Sill			=	1,
			LeftSide		=	2,
			Head			=	3,
			RightSide		=	4,
			LeftStepHead	=	5,
			RightStepHead	=	6,
			OctagonHead		=	7
		}

		/// <summary>
		/// No member has the value 0, so the CenterValid field of a default JoineryInfo holds an
		/// unnamed 0 rather than Always.
		/// </summary>
		public enum CenterValidTypes
		{
			Always					=	1,
			Only_When_Both_are_Not	=	5
		}

		public enum CheckRailSetups
		{
			Horizontal		=	0,
			SelectperBar	=	1
		}

		/// <summary>
		/// Describes one segment with both a line and a radius slot plus cut, sweep and overall-box
		/// values. Because this is a struct, changing a copy read from a collection does not change
		/// the stored element.
		/// </summary>
		public struct CompSegment
		{
			public SegmentList	SegList;
			public ISegment		Seg;
			public CSOrientation Orientation;
			public LineSegment	LineSeg;
			public RadiusSegment RadSeg;
			public double		JoineryStartAngle;
			public double		JoineryEndAngle;
			public double		StartCutAngle;
			public double		EndCutAngle;
			public Point		StartPoint;
			public Point		EndPoint;
			public double		CompLength;

			/// <summary>
			/// The radii and overall sizes are float while the angles and CompLength are double, so
			/// mixing them in arithmetic widens the floats to double.
			/// </summary>
			public float		OSRadius;
			public float		ISRadius;

			public double		RadiusStartAngle;
			public double		RadiusEndAngle;
			public double		RadiusSweepAngle;

			public float		OAWidth;
			public float		OAHeight;

			public float		OAStartX;
			public float		OAStartY;		

			public RadiusBox	RadiusBox;
		}

		public struct CompSettings
		{		
			public float					SillO;
			public float					SideO;
			public float					LeftSideO;
			public float					RightSideO;
			public float					HeadO;
					
			public float					SillT;
			public float					SideT;
			public float					LeftSideT;
			public float					RightSideT;
			public float					HeadT;
					
			public ConstructionType			RectSill;
			public ConstructionType			RectHead;
			public ConstructionType			PolyPointHead;
			public ConstructionType			PolyPointSill;
			public ConstructionType			PolyTrapSSide;
			public ConstructionType			PolyTrapTSide;
			public ConstructionType			PolyClipHead;
			public ConstructionType			PolyParaSill;
			public ConstructionType			PolyParaHead;
			public ConstructionType			RadSill;
			public ConstructionType			RadEyeSill;
			public ConstructionType			RadQEyeTSide;
			public ConstructionType			RadExtEyeSide;
			public ConstructionType			RadGothicHead;
		}
		/// <summary>
		/// Miter is 0, so any ConstructionType field left unset in CompSettings reads as Miter.
		/// </summary>
		public enum ConstructionType
		{
			Miter				=	0,
			LapSillThrough		=	1, 
			LapHeadThrough		=	2, 
			LapSideThrough		=	3
		}

		public enum CustomSpecifyDirections
		{
			LeftToRight_BottomToTop_Only =	0,
			LeftToRight_TopToBottom_Only =	1,
			All							 =	2
		}

		/// <summary>
		/// The values are 0, 1 and 5 with gaps between them, so casting 2, for instance, gives an
		/// unnamed value. A default field reads as Daylight_Opening.
		/// </summary>
		public enum DivisionStartPointEnum
		{
			Daylight_Opening = 0,
			Glass			 = 1,
			Frame			 = 5
		}

		public enum DivisionType
		{
			Equal_Daylights		=	0,
			Equal_CenterLines	=	1,
			Prairie				=	2
		}

		/// <summary>
		/// Like CenterValidTypes this enum has no member with value 0, so a default FrankType is
		/// not one of the named patterns.
		/// </summary>
		public enum FLWType
		{
			LitePattern13	=	1,
			LitePattern14	=	2
		}
		
		/// <summary>
		/// Here Glass is 0, which is the reverse of DivisionStartPointEnum, so a default
		/// InternalSpacerOffsetPoint means Glass, not Daylight_Opening.
		/// </summary>
		public enum InternalStartPointEnum
		{
			Daylight_Opening = 5,
			Glass = 0
		}

		/// <summary>
		/// Copying this struct copies its nested structs by value. The Glass and GBList references
		/// inside the three grille structures are still shared, however, so changing a copied
		/// list's contents affects the original.
		/// </summary>
		public struct JoineryInfo
		{
			public bool							AllDOsSame;
			public bool							DoSizing;
			public StandardPrairieOptions		StandardType;

			public DivisionType					DivisionType;
			public DivisionStartPointEnum		DivisionStartPoint;
			public OctagonDivisionType			OctagonDivision;
			public float						EqualDivisionBarThickness;

			public float						InternalBarThickness;
			public float						InternalBarThickness_WideCheckRail;
			public bool							InternalDrawn2InsideSpacer;
			public float						InternalInsideSpacerOffset;
			public InternalStartPointEnum		InternalSpacerOffsetPoint;

			public baseGrilleStructure			ExteriorGrilles;
			public baseGrilleStructure			InteriorGrilles;
			public baseGrilleStructure			InternalGrilles;

			public bool							CraftsmanCheckRail;
			public float						CraftsmanCheckRailThickness;
			public CheckRailSetups				CheckRailSetup;

			public LadderType					LadderType;
			public FLWType						FrankType;
			public float						Prairie_Craftsman_Size;
			public float						StandardCheckrailSpace;
			public Prairie_Craftsman_StartEndPoints	Prairie_Craftsman_StartEndPoint;
			public bool							CraftsmanMiddle;
			public WideHighReference			NumberWideReference;
			public WideHighReference			NumberHighReference;

			public float						LightSpeedHeightOffset;
			public float						LightSpeedWidthOffset;
			public SurroundSettings				SurroundSettings;
			public bool							CustomSpecifyValid;

			public bool							AlwaysUseCustomSpecify;
			public RoundEnum					CustomSpecifyRounding;
			public CustomSpecifyDirections		CustomSpecifyDirectionApplicable;

			public CenterValidTypes				CenterValid;
			public bool							ReorderGlass;
			public bool							ShowCornerDLO;
			public bool							ValidateCorner;

			public float						MinPrairieCraftsmanSize;
			public float						MinCenterHorizontalDLO;
			public float						MinCenterVerticalDLO;
			public float						MinGrilleBarSpacing;
			public float						MinDLODistance;
			public float						MaxGrilleBarSpacingLimitationValue;
			public bool							RoundBarXLocationsfromGlass;
			public bool							RoundBarYLocationsfromGlass;
			public float						RoundBarLocationsTolerance;
			public RoundTypes					RoundCornerDLO;
			public float						RoundCornerDLOTol;
			public bool							PerimeterValid;
			public TDLSettingsStructure			TDLSettings;

			public float						CheckrailThickness;
			public bool							HasCheckrail;

			public float						InternalBarThickness_Checkrail;
		}

		public struct LadderSegs
		{
			public int	LadderCount;
			public int	Head;
			public int	LeftSide;
			public int	RightSide;
			public int	Sill;
		}

		public enum LadderType
		{
			Ladder				=	0,
			TopOnly				=	1,
			Empress				=	2,
			Frank				=	3,
			Inverted			=	4,
			UpperSashPrairie	=	5,
			NewEngland			=	6,
			TopOnly_Prairie		=	7

		}

		public enum OctagonDivisionType
		{
			FollowDivisionType		=	0,
			ThreeDivsionToCorners	=	1,
			DivisionFromCorners		=	2
		}

		public enum Prairie_Craftsman_StartEndPoints
		{
			OutsideUnit_CenterOfBar			=	0,
			DaylightOpening_DaylightOpening	=	5,
			DaylightOpening_CenterOfBar		=	10
		}

		/// <summary>
		/// The ArrayList is null until it is assigned, and it is untyped, so items must be cast
		/// when read.
		/// </summary>
		public struct QtsQuestionList
		{
			public ArrayList alQTS;
		}

		public struct QuestionStructure
		{
			public string				Name;
			public QuestionTypes		QuestionType;
			public bool					Visible;
			/// <summary>
			/// The items are untyped objects, so storing value types such as AnswerStructure boxes
			/// them, and reading them back needs a cast.
			/// </summary>
			public ArrayList			Answers;
		}

		public struct RadiusBox
		{
			public	Point	StartPoint;
			public	Point	EndPoint;
		}

		/// <summary>
		/// RoundAllValues is 0, so an unset CustomSpecifyRounding rounds all values.
		/// </summary>
		public enum RoundEnum
		{
			RoundAllValues			=	0,
			OnlyRoundUnchangedValues=	1, 
			NoRound					=	2
		}

		public enum RoundTypes
		{
			None			=	0,
			DecimalPlaces	=	5,
			Tolerance		=	10
		}

		public enum StandardPrairieOptions
		{
			Prairie			=	0,
			Perimeter		=	1
		}

		public struct SurroundSettings
		{
			public bool							HasSurround;
			public float						SurroundSillOffsetfromDLO;
			public float						SurroundSideOffsetfromDLO;
			public float						SurroundHeadOffsetfromDLO;
			public float						SurroundSillWidth;
			public float						SurroundSideWidth;
			public float						SurroundHeadWidth;
			public DivisionStartPointEnum		StartPoint;
		}

		public struct TDLSettingsStructure
		{
			public bool				HasTDLGlass;
			public float			TDLGlassOffsetfromGlass;
			public float			TDLGlassOffsetfromCLGrille;
		}

		public enum WideHighReference
		{
			Daylight_Opening	=	0,
			Number_Of_Bars		=	1
		}

		/// <summary>
		/// Holds the settings for one grille layer. Its SurroundSettings is a copy separate from
		/// the one in JoineryInfo, so setting one does not update the other.
		/// </summary>
		public struct baseGrilleStructure
		{
			public bool							DrawGrilleBars;
			public float						BarThickness;
			public float						CheckRailBarThickness;
			public bool							DrawToCutLength;
			public float						CopingOffset;
			public float						CopingOffsetSide;
			public float						CopingOffsetSill;
			public float						CopingOffsetHead;
			public DivisionStartPointEnum		CopingStartPoint;
			
			public Glass						Glass;
			public GrilleBarList				GBList;
			public SurroundSettings				SurroundSettings;
		}

		#endregion
	}
}
