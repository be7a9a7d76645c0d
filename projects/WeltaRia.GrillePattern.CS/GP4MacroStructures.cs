using TormeVex;
using System;
using System.Collections;
using Microsoft.VisualBasic;


namespace WeltaRia.GrillePattern
{
    public partial class GP4 : clsGrillePattern
    {



        #region Module Level Data Structures
       
        //This is the main structure used to hold all macro level information. This gets sent to all sub routines and gets modified as needed. All macro decisions are
        //done based upon the items in this structure
        public struct AnswerStructure
        {
            public string Name;
            public bool Visible;
            public float FloatValue;
        }
        
        //I believe we need to modify this. I'm not sure. We can't decide the orientaion of a segment
        //until we start checking for 'START' and 'END'. till then we use this enum.
        //The business logic we are going to use is to start with the shape name, then check the type of 
        //segment (line, Radius)
        //and then check for start CCW or CW, this way we can decide what corresponds to what orientaion.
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


        //A enum that describes the valid types for the CenterValid property for startandEndBars
        //and MiddleBars. 
        public enum CenterValidTypes
        {
            //Always
            Always = 1,
            //Only_When_Both_are_Not
            Only_When_Both_are_Not = 5
        }

        //Enama that indicates the Check Rail setups for the Poly shapes.
        //If both the settings given the width and height check rail
        //bar setups, then they should be given higher priority over 
        //individual bars having custom settings

        public enum CheckRailSetups
        {
            //Horizontal
            Horizontal,
            //SelectperBar
            SelectperBar
        }

        //A Structure that would hold some important 
        //information that is being used macro decisions
        //Typicaly all the members will contain a valid value
        //if they are applicable to the Shape given.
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

            //All these Radius properties are all in Inches
            //User has to convert this to mm when necessary.
            public float OSRadius;
            public float ISRadius;
            public double RadiusStartAngle;
            public double RadiusEndAngle;
            public double RadiusSweepAngle;

            //ALl these properties are to help to create a surround for an
            //arc shape.

            //This is just Width and Height calculated from 
            //the points of Radius segment we pass.
            public float OAWidth;
            public float OAHeight;

            //These are the start points of the Radius segments upper left coordinates
            public float OAStartX;
            public float OAStartY;

            /// <summary>
            /// The box taken from the radius segment's points. OAWidth, OAHeight and OAStart come
            /// from the same points.
            /// </summary>
            public RadiusBox RadiusBox;   
        }

        /// <summary>
        /// These are all applicaple setting that are available to affect the CONSTRUCTION of the poly pattern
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


        public enum ConstructionType
        {
            Miter,
            LapSillThrough,
            LapHeadThrough,
            LapSideThrough
        }


        public enum CustomSpecifyDirections
        {
            LeftToRight_BottomToTop_Only,
            LeftToRight_TopToBottom_Only,
            All

        }

        public enum DivisionStartPointEnum
        {
            /// <summary>
            /// Frame is set to 5 explicitly, so the values 2 to 4 are never named. Code that stores
            /// or compares these values as numbers must keep them as they are.
            /// </summary>
            Daylight_Opening,
            Glass,
            Frame = 5
        }

        public enum DivisionType
        {
            Equal_Daylights,
            Equal_CenterLines,
            Prairie

        }

        public enum FLWType
        {
            /// <summary>
            /// Numbering starts at 1, so a default FLWType of 0 is not one of the named patterns.
            /// </summary>
            LitePattern13 = 1,
            LitePattern14
        }


        public enum InternalStartPointEnum
        {
            //This could not be the wanted one. i need to recheck this. I am not sure
            //which one would be the right one. 
            Daylight_Opening = 5,
            Glass = 0
        }



        public struct JoineryInfo
        {
            //BOOLEANS ARE MOSTLY TO HAVE YOURS AND OUR NAMES STANDARDIZED        
            public bool AllDOsSame;
            public bool DoSizing;

            //	***************AMERICAN CLASSIC*********************************
            public StandardPrairieOptions StandardType;
            public DivisionType DivisionType;
            public DivisionStartPointEnum DivisionStartPoint;
            public OctagonDivisionType OctagonDivision;
            public float EqualDivisionBarThickness;

            //	***************Internal****************************************
            public float InternalBarThickness;
            public float InternalBarThickness_WideCheckRail;
            public bool InternalDrawn2InsideSpacer;
            public float InternalInsideSpacerOffset;
            public InternalStartPointEnum InternalSpacerOffsetPoint;

            //	***************Exterior****************************************
            public baseGrilleStructure ExteriorGrilles;
            //	***************Interior****************************************
            public baseGrilleStructure InteriorGrilles;
            //	***************Craftsman Bars****internal/External*************
            public baseGrilleStructure InternalGrilles;
            public bool CraftsmanCheckRail;
            public float CraftsmanCheckRailThickness;
            public CheckRailSetups CheckRailSetup;
            public LadderType LadderType;
            public FLWType FrankType;
            public float Prairie_Craftsman_Size;
            //	***************Frank Lloyd Wright*********************************
            //some redundancy with CraftsmanCheckRail
            public float StandardCheckrailSpace;
            public Prairie_Craftsman_StartEndPoints Prairie_Craftsman_StartEndPoint;
            public bool CraftsmanMiddle;
            public WideHighReference NumberWideReference;
            public WideHighReference NumberHighReference;

            public float LightSpeedHeightOffset;
            public float LightSpeedWidthOffset;

            //****************Vinyl Surround******************************
            public SurroundSettings SurroundSettings;

            //************Custom Grille Apperance settings***************
            public bool CustomSpecifyValid;
            public bool AlwaysUseCustomSpecify;
            public RoundEnum CustomSpecifyRounding;
            public CustomSpecifyDirections CustomSpecifyDirectionApplicable;
            public CenterValidTypes CenterValid;
            public bool ReorderGlass;
            public bool ShowCornerDLO;
            public bool ValidateCorner;

            public float MinPrairieCraftsmanSize;
            public float MinCenterHorizontalDLO;
            public float MinCenterVerticalDLO;
            public float MinGrilleBarSpacing;
            public float MinDLODistance;
            public float MaxGrilleBarSpacingLimitationValue;

            public bool RoundBarXLocationsfromGlass;
            public bool RoundBarYLocationsfromGlass;
            public float RoundBarLocationsTolerance;

            public RoundTypes RoundCornerDLO;
            public float RoundCornerDLOTol;
            public bool PerimeterValid;
            public TDLSettingsStructure TDLSettings;

            //Paradigm4 Properties v2.6
            public float CheckrailThickness;
            public bool HasCheckrail;
            public float InternalBarThickness_Checkrail;
        }

        /// <summary>
        /// Segment indexes or counts for the ladder layout, one for each side of the shape, plus a
        /// total.
        /// </summary>
        public struct LadderSegs 
        {
            public int LadderCount;
            public int Head;
            public int LeftSide;
            public int RightSide;
            public int Sill;
        }


        public enum LadderType
        {
            Ladder,
            TopOnly,
            Empress,
            Frank,
            Inverted,
            UpperSashPrairie,
            NewEngland,
            TopOnly_Prairie
        }

        public enum OctagonDivisionType
        {
            FollowDivisionType,
            ThreeDivsionToCorners,
            DivisionFromCorners
        }

        public enum Prairie_Craftsman_StartEndPoints
        {
            /// <summary>
            /// The explicit values 0, 5 and 10 may be stored or compared as numbers, so they should
            /// not be renumbered.
            /// </summary>
            OutsideUnit_CenterOfBar = 0,
            DaylightOpening_DaylightOpening = 5,
            DaylightOpening_CenterOfBar = 10
        }

        /// <summary>
        /// Holds the question list as an untyped ArrayList, so every item must be cast back when
        /// read.
        /// </summary>
        public struct QtsQuestionList
        {
            public ArrayList alQTS;


        }
        public struct QuestionStructure
        {
            public string Name;
            public QuestionTypes QuestionType;
            public bool Visible;
            //Variable to hold all the possible answers
            public ArrayList Answers;
        }

        /// <summary>
        /// Corner points for the rectangle around a radius segment.
        /// </summary>
        public struct RadiusBox
        {
            public Point StartPoint;
            public Point EndPoint;
        }

        public enum RoundEnum
        {
            RoundAllValues,
            OnlyRoundUnchangedValues,
            NoRound
        }

        public enum RoundTypes
        {
            None,
            DecimalPlaces = 5,
            Tolerance = 10

        }

        public enum StandardPrairieOptions
        {
            Prairie,
            Perimeter

        }


        /// <summary>
        /// Offsets are measured from the daylight opening. Widths are given separately for sill,
        /// side and head.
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
            public DivisionStartPointEnum StartPoint;
        }

        /// <summary>
        /// Settings for true divided lite glass, offset either from the glass or from the grille
        /// centerline.
        /// </summary>
        public struct TDLSettingsStructure
        {
            public bool HasTDLGlass;
            public float TDLGlassOffsetfromGlass;
            public float TDLGlassOffsetfromCLGrille;
        }


        /// <summary>
        /// Chooses whether the wide and high counts mean daylight openings or number of bars.
        /// </summary>
        public enum WideHighReference
        {
            Daylight_Opening,
            Number_Of_Bars

        }

        #endregion


        #region Ladder Setup Structures
        #endregion
        #region Barspacing Structures

        #endregion


        #region Ladder Init Structures
        #endregion

        #region Bar Spacing Structures
        

      #endregion
        //This structure is used when you have a straight grille bar. Basically the construction of the bar is either
        //created from the daylight opening, the glass, or between the two. This is most frequently seen on flat bars
        //on the outside of the Unit
        public struct baseGrilleStructure
        {
            /// <summary>
            /// Settings for one set of straight grille bars: thickness, coping offsets and the
            /// glass and bar list they belong to.
            /// </summary>
            public bool DrawGrilleBars;
            public float BarThickness;
            public float CheckRailBarThickness;
            public bool DrawToCutLength;
            public float CopingOffset;
            public float CopingOffsetSide;
            public float CopingOffsetSill;
            public float CopingOffsetHead;
            //If Offsets are zero then go with the startpoint.
            public DivisionStartPointEnum CopingStartPoint;
            /// <summary>
            /// Being a struct, copying it copies these references, so copies share the same Glass
            /// and bar list objects.
            /// </summary>
            public Glass Glass;
            public GrilleBarList GBList;
            public SurroundSettings SurroundSettings;
        }

        #region Support Functions

        /// <summary>
        /// Suggests bar counts across and up for one glass pane from its daylight opening size. The
        /// ladder and bar string parameters are left untouched here.
        /// </summary>
        private bool GetStandardNum(int GlassNum, ref int[] StdNumWide, ref int[] StdNumHigh, ref LadderSegs LadderCount, ref string HorizontalBars, ref string VerticalBars)
        {
            float StandardWidth = 10;
            Glass oGlass;
            bool retval = false;
            StandardWidth = 10F;
            // Both arrays are always replaced with one-element arrays, so callers get a single
            // suggested count per direction whatever they passed in.
            StdNumWide = new int[1];
            StdNumHigh = new int[1];

            // When the indexed glass is null, the arrays stay at their default 0 and the method
            // returns false; callers should check the return before using the counts.
            oGlass = window.glass[GlassNum];
            if (oGlass != null)
            {
                // Bars across = daylight width over a fixed 10-unit spacing, rounded to nearest.
                // Example: DOWidth 34 gives 3.4, so 3 bars; DOWidth 35 gives 4 by RoundNearest.
                StdNumWide[0] = (int)Math.Round(GeneralMath.Round(oGlass.DOWidth / StandardWidth, 0, GeneralMath.RoundDirection.roundNearest));
                // Bars up use only half the daylight height, so fewer bars go up than across for
                // the same size. Example: DOHeight 50 gives 25 / 10 = 2.5, then RoundNearest to a
                // whole count.
                StdNumHigh[0] = (int)Math.Round(GeneralMath.Round((oGlass.DOHeight / 2) / StandardWidth, 0, GeneralMath.RoundDirection.roundNearest));
                retval = true;
            }
            return retval;
        }

        /// <summary>
        /// Builds the joinery settings for this pattern: prairie division with top-only ladder
        /// joinery, plus light-speed offsets taken from the grille application.
        /// </summary>
        private JoineryInfo GetJoineryType(Glass oGlassRef)
        {
            // Starts from default(JoineryInfo), so every field not set below is zero, false, null
            // or the first enum member. For example, DivisionStartPoint is Daylight_Opening and
            // CenterValid is 0, which matches neither named CenterValidTypes value.
            JoineryInfo JoineryI = default(JoineryInfo);
            JoineryI.LadderType = LadderType.TopOnly;
            JoineryI.DivisionType = DivisionType.Prairie;
            // Fallback prairie size of half the window height, used only when no glass is given.
            JoineryI.Prairie_Craftsman_Size = (float)(window.Height / 2F);

            if (oGlassRef != null)
                JoineryI.Prairie_Craftsman_Size = (float)(oGlassRef.Height / 2F);

            //Craftsman main property

            JoineryI.Prairie_Craftsman_StartEndPoint = Prairie_Craftsman_StartEndPoints.OutsideUnit_CenterOfBar;
            JoineryI.LightSpeedHeightOffset = Grilleapp.LightSpeedOffsetHead;
            JoineryI.LightSpeedWidthOffset = Grilleapp.LightSpeedOffsetSide;
            return JoineryI;
        }

        private void ValidateGAIandGlass(ref bool[] Valid)
        {
        }

        #endregion
        #region Company Specific Functions
        /// <summary>
        /// This is a very essential function. Every company is guarenteed to have this function
        /// and it should be customized to meet thier company requirements
        /// </summary>
        /// <param name="oGlass"></param>
        private void SetCompanyDefaults(Glass oGlass)
        {
        }
        #endregion
        #region Optional Functions
        /// <summary>
        /// Custom Function to reroder the Glass Based upon some
        /// other criteria.
        /// </summary>
        /// <param name="window"></param>
        /// <param name="CurrentGlassOrder"></param>
        /// <returns></returns>
        private object CustomReorderGlass(Window window,  GlassList CurrentGlassOrder)
        {
            object retval = null;
            return retval;
        }

        private object CustomizePreviousBars(Glass oglass, Window window, GrilleBarList DefaultPrevGBs, JoineryInfo JoineryI)
        {
            object retval = null;
            return retval;
        }
        /// <summary>
        /// Used when we want to change the company behaviour
        /// in reference to Max and Min-limits
        /// </summary>
        /// <param name="oGlass"></param>
        /// <param name="sMinWide"></param>
        /// <param name="sMaxWide"></param>
        /// <param name="sMinHigh"></param>
        /// <param name="sMaxHigh"></param>
        /// <returns></returns>
        private object GetCompanyMinMaximums(Glass oGlass, float sMinWide, float sMaxWide, float sMinHigh, float sMaxHigh)
        {
            object retval = null;
            return retval;
        }
        #endregion
        #region Property Bag
        /// <summary>
        /// Looks up a custom property stored in the pattern's property bag. The key is the pattern
        /// ID, then "CustomProperty", then the property name. Returns null when the bag is missing
        /// or the key has no value.
        /// </summary>
        public static object GetCustomGrillePatternProperty(AGrillePattern SourceGrillePattern, string PropertyName)
        {
            // Information.IsNothing is true for a null reference, so a pattern without a property
            // bag falls through and returns null.
            if (!(Information.IsNothing(SourceGrillePattern.PropertyBag)))
            {
                // The key must be built in exactly this form wherever the value is stored, or the
                // lookup returns nothing.
                object val = SourceGrillePattern.PropertyBag[Convert.ToString(SourceGrillePattern.ID) + "CustomProperty" + PropertyName];
                if (!(Information.IsNothing(val)))
                {
                    return val;
                }
            }
            return null;
        }
        #endregion
    }
}
