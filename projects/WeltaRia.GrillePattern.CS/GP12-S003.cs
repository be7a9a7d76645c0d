/*
 * Declares, inside the partial GP12 grille-pattern class, the option enums and plain value-type
 * structs that carry the pattern's settings. baseGrilleStructure holds per-side bar data and
 * appears twice inside JoineryInfo, which also gathers the joinery choices and the hub, surround
 * and TDL substructures. The question and answer structs describe questions and their answer
 * lists. CompSegment, RadiusBox and CompSettings carry component geometry and construction
 * choices. Because the settings types are structs, assigning one copies every field, nested
 * structs included, so changing the copy leaves the source as it was.
 */
using System;
using System.Collections;

using WeltaRia.GrillePattern;

using static WeltaRia.GrillePattern.GP12;

namespace WeltaRia.GrillePattern
{
    #region Nested Type: GP12
    /// <summary>
    /// Summary description for GP12.
    /// </summary>
    public partial class GP12 : clsGrillePattern
    {
        #region Local Structures
        //Keys for setting things

        public enum WideHighReference { Daylight_Opening, Number_Of_Bars };
        /// <summary>
        /// Most of these enums start at an implicit 0, so a default-initialized JoineryInfo holds
        /// the first member of each, here NumberHigh_At_Center.
        /// </summary>
        public enum HorizontalDivisionReference { NumberHigh_At_Center, NumberHigh_At_Side, NumberHighByRectangle };
        public enum AdditionalRadiusDivisionType { ParallelHead, EqualDivision };
        public enum CornerSpokeIntersectionType { Centered, AboveCorner , BelowCorner};
        public enum HorizontalDivisionType { EqualDivisionfromCenter, EqualDivisionfromSide, EqualDivisionfromCenterofSpoke };
        public enum DivisionStartPointEnum { Daylight_Opening, Glass };
        /// <summary>
        /// The members are 0 and 5 rather than 0 and 1, so this Daylight_Opening does not share a
        /// numeric value with DivisionStartPointEnum.Daylight_Opening, which is 1. Casting one enum
        /// to the other turns 1 into a value that names no member here.
        /// </summary>
        public enum InternalStartPointEnum { Glass = 0, Daylight_Opening = 5 };
        public enum DivisionType { Equal_Daylights, Equal_CenterLines };
        public enum RadiusDivisionType { EqualDivisionfromCenter, RadiusSpecified, FollowVertDaylightOpening, EqualDivisionfromCenter_1stLightHalfHeight };
        /// <summary>
        /// No member is 0, so the zeroed TriCornerType in a default JoineryInfo names no member.
        /// After HeadSideMitered_SpokeLappedToSide = 3, the next three members take 4, 5 and 6
        /// implicitly, and 2 is unused.
        /// </summary>
        public enum TriCornerConstruction { Tri_Corner = 1, HeadSideMitered_SpokeLappedToSide = 3, HeadSideMitered_SpokeLappedToHead, HeadSideMitered_SpokeMiteredToCenter, SideSpokeMitered_HeadLappedToSpoke }
        public enum CSOrientation { None, Sill, LeftSide, Head, RightSide, LeftStepHead, RightStepHead, OctagonHead };
        /// <summary>
        /// This enum types JoineryInfo.FlankerSpokeValidationBehavior. With values 0 and 5, that
        /// field defaults to OverrideFlankerPA.
        /// </summary>
        public enum TriCornerAboveCornerBehavior { OverrideFlankerPA = 0, DropRadius = 5 };
        /// <summary>
        /// The explicit 0, 1 and 2 match what implicit numbering would give. All, at 2, is the last
        /// and widest choice.
        /// </summary>
        public enum CustomSpecifyDirections { LeftToRight_BottomToTop_Only = 0, LeftToRight_TopToBottom_Only = 1, All = 2 };
        /// <summary>
        /// Uses the same 0/5 spacing, so JoineryInfo.Patterntype defaults to Normal.
        /// </summary>
        public enum PatternType { Normal = 0, Border = 5 };
        /// <summary>
        /// Array is 2 and Arrayed_To_Center is 3, leaving 1 unused. StandardSpoke is the zero
        /// default.
        /// </summary>
        public enum SpokeJoinery { StandardSpoke = 0, Array = 2, Arrayed_To_Center = 3 };
        public enum RoundEnum { RoundAllValues = 0, OnlyRoundUnchangedValues = 1, NoRound = 2 };

        //Base data for the type of construction for a particular area of the Grille
        public enum ConstructionType {Miter = 0, LapSillThrough = 1, LapHeadThrough = 2, LapSideThrough = 3};

        /// <summary>
        /// The values 0, 2 and 15 are not consecutive, so a numeric range check or increment would
        /// not step from one member to the next.
        /// </summary>
        public enum SpokeAngleType { EqualArchLengthsFromCorner = 0, EqualArchLengths = 2, ProportionedAngles = 15 };

        /// <summary>
        /// The values jump from 0–4 to 10, 15 and 20. Border here is 10 while PatternType.Border is
        /// 5, so the two Border members cannot be converted by a plain cast.
        /// </summary>
        public enum PatternConfiguration { Standard = 0, VerticalsEndAtHorizontal = 1, Ladder = 2, ClosedHub = 3, SolidHub = 4, Border = 10, TopHorzLadder = 15, SplitHub = 20 };

        public enum BringThroughOptions { MustMatch = 0, HorizontalVaries = 1, VerticalVaries = 2 };
        public enum VerticalAlignmentOptions { Standard_True_Alignment = 0, Adjusted_Alignment_For_Non_Symmetrical_Alignment = 5 };
        public enum SpokeDefaultOptions { MatchNumberWide = 0, Always3forLadder_Border = 1 };

        //Data used on a per area basis
        public struct baseGrilleStructure
        {
            public bool DrawGrilleBars;
            public float BarThickness;
            public bool DrawToCutLength;
            public float CopingOffset;
            public float CopingOffsetSide;
            public float CopingOffsetSill;
            public float CopingOffsetHead;
            /// <summary>
            /// Typed by DivisionStartPointEnum, whose zero member is Daylight_Opening, so a default
            /// structure measures coping from the daylight opening.
            /// </summary>
            public DivisionStartPointEnum CopingStartPoint;
            public Glass Glass;
            public GrilleBarList GBList;
        };


        /// <summary>
        /// In a default instance SolidHubValid and SolidHubEqualDO are false and every offset and
        /// the radius are 0.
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
        /// In a default instance HasSurround is false and all six offsets and widths are 0.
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
        /// In a default instance HasTDLGlass is false and both offsets are 0.
        /// </summary>
        public struct TDLSettingsStructure
        {
            public bool HasTDLGlass;
            public float TDLGlassOffsetfromGlass;
            public float TDLGlassOffsetfromCLGrille;
        }

        //The main settings struct.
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
            /// <summary>
            /// SpecifyMinSpokeAngle and SpecifyMaxSpokeAngle both default to 0. The struct has no
            /// constructor or checks, so any ordering between them depends on whoever fills them.
            /// </summary>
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
            /// <summary>
            /// ExteriorGrilles and InteriorGrilles are separate nested struct copies. Each side
            /// keeps its own draw flags, bar thickness and coping offsets, and changing one side's
            /// values leaves the other untouched.
            /// </summary>
            public baseGrilleStructure ExteriorGrilles;
            public baseGrilleStructure InteriorGrilles;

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

            //New for GP12.
            public bool BorderValid;
            public float BorderSize;

            //New for GP52024
            public bool SplitHubValid;          //Though they're all the same thing, keeping these separate.  
            public bool ClosedHubValid;
            public bool TopHorizontalLadderValid;

            //For templates when coupling/uncoupling
            public SolidHubSettings SolidHubSettings;

            public bool LockMultiDLODivisionType;

            /// <summary>
            /// Defaults to MustMatch, the zero member of BringThroughOptions.
            /// </summary>
            public BringThroughOptions BringThroughOption;
            public bool MatchTopEdgeDLO;
            public float MatchDLOOffset;

            public VerticalAlignmentOptions VerticalAlignment;
            public SpokeDefaultOptions SpokeDefaulting;

            public bool TESTINGCustomSpecify;

            public TDLSettingsStructure TDLSettings;

        };

        //Qts
        public struct QuestionStructure              // The Individual Question
        {
            public string Name;              // Name of the Question
            public QuestionTypes QuestionType;    // Determines the type of control
            public bool Visible;             // Is it visible ?
            /// <summary>
            /// ArrayList is a reference type, so copying a QuestionStructure copies only the
            /// reference and both copies share one Answers list. In a default instance Answers is
            /// null until a list is assigned.
            /// </summary>
            public System.Collections.ArrayList Answers;    // ArrayList of AnswerStructure
        };

        public struct AnswerStructure                // The Individual Answer
        {
            public string Name;              // Name of the Answer
            public bool Visible;             // Return Value
            public float FloatValue;              // Return value if answer  is supposed to be a float
            //float is used since control accepts values only in the double format
        };

        public struct QtsQuestionList   // List Of Questions For QTS Form
        {
            /// <summary>
            /// ArrayList stores items as object, so each struct added to it is boxed. Reading an
            /// item back needs an unboxing cast, which yields a copy; changing that copy does not
            /// change the stored item.
            /// </summary>
            public System.Collections.ArrayList alQTS;      // This holds the QuestionStructure
        };
        #endregion


        #region CustomReorderGlass
        private object CustomReorderGlass(Window window, GlassList CurrentGlassOrder) { object result = null; return result; }

        #endregion



        private object CustomizePreviousBars(Glass oglass, Window window, GrilleBarList DefaultPrevGBs, GP12.JoineryInfo JoineryI) { object result = null; return result; }

        private void CustomizeFlankerSpokeAngle(ref double FlankerPA, float sXCoord, float sYCoord, float sGrilleRadius, Glass oGlass, ref GP12.JoineryInfo JoineryI) { }



        // OctagonMod>>
        public struct CompSegment
        {
            /// <summary>
            /// SegList, Seg, LineSeg and RadSeg are independent fields. Setting one does not fill
            /// the others.
            /// </summary>
            public SegmentList SegList;
            public ISegment Seg;
            public CSOrientation Orientation;

            public LineSegment LineSeg;
            public RadiusSegment RadSeg;

            /// <summary>
            /// The angles and CompLength are double while the radius and overall-size fields below
            /// are float. Mixing them in arithmetic widens the floats to double, and storing a
            /// double result back into a float field needs an explicit cast.
            /// </summary>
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


            /// <summary>
            /// RadiusBox is itself a struct of two Points, so assigning this field copies both
            /// corner points together.
            /// </summary>
            public RadiusBox RadiusBox;
        }

        public struct RadiusBox
        {
            public Point StartPoint;
            public Point EndPoint;
        }

        public struct CompSettings
        {
            /// <summary>
            /// The O and T float groups each have a shared SideO or SideT next to separate left and
            /// right values. All of them default to 0.
            /// </summary>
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

            /// <summary>
            /// ConstructionType has Miter as 0, so every construction field in a default
            /// CompSettings reads Miter until it is set.
            /// </summary>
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

        //<< OctagonMod
    }
    #endregion

}
