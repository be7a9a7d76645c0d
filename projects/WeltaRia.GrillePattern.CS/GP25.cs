/*
 * GP25 is a grille pattern built on clsGrillePattern, and most of its body is nested structs and
 * enums that describe joinery options, component segments, per-side construction settings,
 * surround and TDL settings, and question and answer records. Its one public field, JoineryI,
 * holds a JoineryInfo value. GetStandardNum turns a glass's daylight-opening width and height into
 * whole module counts. GetJoineryType writes a fixed set of diamond-pattern defaults into the
 * caller's JoineryInfo. The static GetCustomGrillePatternProperty reads a per-pattern value from
 * another pattern's PropertyBag.
 */
using TormeVex;
using ZALDETIA.Interface;
using WeltaRia.Parametric;
using System;
using System.Collections;
using System.Drawing;
using System.Windows.Forms;
using Microsoft.VisualBasic.CompilerServices;
using Microsoft.VisualBasic;
using Microsoft.VisualBasic.FileIO;
using System.Runtime.CompilerServices;
namespace WeltaRia.GrillePattern
{
    public class GP25 : clsGrillePattern
    {
        /// <summary>
        /// JoineryInfo is a struct, so assigning this field or passing it by value copies every
        /// setting; only a ref parameter, as GetJoineryType takes, changes the caller's copy.
        /// </summary>
        public JoineryInfo JoineryI;
        public struct AnswerStructure
        {
            public string Name;
            public bool Visible;
            public float FloatValue;
        }
        public enum BringThroughOptions : int
        {
            MustMatch = 0,
            HorizontalVaries = 1,
            VerticalVaries = 2
        }
        /// <summary>
        /// The values step by five (0, 5, 10, 15), and 5 and 10 share bits with 15, so they don't
        /// work as combinable bit flags and are told apart only by equality.
        /// </summary>
        public enum BringThroughValidationOptions : int
        {
            CheckAllMinDistance = 0,
            CheckHorzMinDistance = 5,
            CheckVertMinDistance = 0xA,
            CheckNoMinDistance = 0xF
        }
        public enum CSOrientation : int
        {
            None = 0,
            Sill = 1,
            LeftSide = 2,
            Head = 3,
            RightSide = 4,
            LeftStepHead = 5,
            RightStepHead = 6,
            OctagonHead = 7
        }
        public enum CheckRailSetups : int
        {
            Vertical = 0,
            Horizontal = 1,
            VerticalAndHorizontal = 2,
            SelectperBar = 3
        }
        /// <summary>
        /// One piece of a component. LineSeg and RadSeg sit side by side, and Orientation records
        /// which edge of the opening (sill, side, head, step or octagon head) the piece lies on.
        /// The radius fields describe an arc, with RadiusBox holding its bounding start and end
        /// points.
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
        /// Holds two float values per edge (sill, side, left side, right side, head) in the O and T
        /// groups. It also holds one ConstructionType for each shape-and-edge pair, from rectangles
        /// through polygons to radius and gothic shapes.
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
        /// Picks how corner members meet: a miter, or a lap joint in which the sill, the head or
        /// the side member runs through.
        /// </summary>
        public enum ConstructionType : int
        {
            Miter = 0,
            LapSillThrough = 1,
            LapHeadThrough = 2,
            LapSideThrough = 3
        }
        public enum CustomSpecifyDirections : int
        {
            LeftToRight_BottomToTop_Only = 0,
            LeftToRight_TopToBottom_Only = 1,
            All = 2
        }
        public enum DivisionStartPointEnum : int
        {
            Daylight_Opening = 0,
            Glass = 1
        }
        public enum DivisionType : int
        {
            Equal_Daylights = 0,
            Equal_CenterLines = 1
        }
        /// <summary>
        /// The numbering differs from DivisionStartPointEnum: Glass is 0 here but 1 there, and
        /// Daylight_Opening is 5 here but 0 there. A cast between the two enums therefore swaps or
        /// loses the meaning.
        /// </summary>
        public enum InternalStartPointEnum : int
        {
            Daylight_Opening = 5,
            Glass = 0
        }
        /// <summary>
        /// Gathers every joinery option for one pattern: division rules, octagon and head-sill
        /// matching, internal bar and spacer settings, the exterior, interior and internal bar
        /// layers, checkrail setup, light-speed offsets, custom-specify rounding, bring-through
        /// rules, lite counting, TDL glass and minimum DLO distances.
        /// </summary>
        public struct JoineryInfo
        {
            public bool AllDOsSame;
            public DivisionType DivisionType;
            public DivisionStartPointEnum DivisionStartPoint;
            public OctagonDivisionType OctagonDivision;
            public float OctagonOffsetFromCorner;
            public MatchHeadSill MatchHeadSillValid;
            public float MatchHeadSillOffset;
            public VerticalAlignmentOptions VerticalAlignment;
            public float InternalBarThickness;
            public bool InternalDrawn2InsideSpacer;
            public float InternalInsideSpacerOffset;
            public InternalStartPointEnum InternalSpacerOffsetPoint;
            public baseGrilleStructure ExteriorGrilles;
            public baseGrilleStructure InteriorGrilles;
            public baseGrilleStructure InternalGrilles;
            public float CheckrailThickness;
            public CheckRailSetups CheckrailSetup;
            public bool HasCheckrail;
            public float InternalBarThickness_Checkrail;
            public float DiamondMinAngle;
            public WideHighReference WideHighReference;
            public PatternTypes PatternType;
            public float LightSpeedHeightOffset;
            public float LightSpeedWidthOffset;
            public float LightSpeedHeightOffset_ForAnswerVis;
            public float LightSpeedWidthOffset_ForAnswerVis;
            public float LightSpeed_SillOffset;
            public float LightSpeed_HeadOffset;
            public SurroundSettings SurroundSettings;
            public bool CustomSpecifyValid;
            public RoundEnum CustomSpecifyRounding;
            public bool AlwaysUseCustomSpecify;
            public CustomSpecifyDirections CustomSpecifyDirectionApplicable;
            public bool ReorderGlass;
            public bool LockMultiDLODivisionType;
            public bool RoundBarXLocationsfromGlass;
            public bool RoundBarYLocationsfromGlass;
            public float RoundBarLocationsTolerance;
            public BringThroughOptions BringThroughOption;
            public bool MatchTopEdgeDLO;
            public float MatchDLOOffset;
            public GrilleBarFillType Filltype;
            public bool XPatternValid;
            public bool SkipDiamondCornerBars;
            public LiteCountSettings LiteCounterSettings;
            public TDLSettingsStructure TDLSettings;
            public BringThroughValidationOptions BringThroughValidation;
            public float Standard_Cross_Size;
            public float MinDLODistance;
            public float MinDLODistance_First;
        }
        public struct LiteCountSettings
        {
            public bool CountTDLLites;
        }
        /// <summary>
        /// Counts of lites by kind. TotalLites is a separate field, so nothing in the struct ties
        /// it to the sum of the other counts.
        /// </summary>
        private struct LiteCounts
        {
            public int RectLites;
            public int RadLites;
            public int TotalLites;
            public int GothicLites;
            public int ScallopLites;
        }
        /// <summary>
        /// Like BringThroughValidationOptions, these values are spaced by five and are matched by
        /// equality rather than as flags.
        /// </summary>
        public enum MatchHeadSill : int
        {
            No = 0,
            YesAlwaysHead = 5,
            YesAlwaysSill = 10,
            YesOptional = 15
        }
        public enum OctagonDivisionType : int
        {
            FollowDivisionType = 0,
            ThreeDivsionToCorners = 1,
            DivisionFromCorners = 2
        }
        public enum PatternTypes : int
        {
            Rectangle = 0,
            Diamond = 1,
            Cross = 2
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

        public enum RoundEnum : int
        {
            RoundAllValues = 0,
            OnlyRoundUnchangedValues = 1,
            NoRound = 2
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
        public struct TDLSettingsStructure
        {
            public bool HasTDLGlass;
            public float TDLGlassOffsetfromGlass;
            public float TDLGlassOffsetfromCLGrille;
        }
        public enum VerticalAlignmentOptions : int
        {
            Standard_True_Alignment = 0,
            Adjusted_Alignment_For_Non_Symmetrical_Alignment = 5
        }
        public enum WideHighReference : int
        {
            Daylight_Opening = 0,
            Number_Of_Bars = 1,
            DiamondNumberOfTouches = 2
        }
        /// <summary>
        /// Settings for one grille layer, as stored in JoineryInfo's ExteriorGrilles,
        /// InteriorGrilles and InternalGrilles. It holds bar and checkrail thickness, whether to
        /// draw to cut length, a general coping offset and one per edge, the point that coping is
        /// measured from, and the layer's Glass, bar list and surround.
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
        /// <summary>
        /// Fills one-element arrays with the module counts across and up for the glass at GlassNum,
        /// using a fixed module size of 10. Both arrays are replaced on every call, so when the
        /// glass slot is null the method returns false and the caller gets arrays holding a single
        /// 0. The result is true only when a glass was found.
        /// </summary>
        private bool GetStandardNum(int GlassNum, ref int[] StdNumWide, ref int[] StdNumHigh)
        {
            float GestaltModuleSize;
            Glass oGlass;
            bool valid = false;
            GestaltModuleSize = 10.0f;
            StdNumWide = new int[1];
            StdNumHigh = new int[1];
            // The index goes straight into window.glass, so GlassNum must be a valid position in
            // that collection.
            oGlass = window.glass[GlassNum];
            if (oGlass != null)
            {
                // The width is divided by the module size and rounded in the RoundUp direction. If
                // that rounding goes to the next whole number, a DOWidth of 24.5 gives 2.45 and
                // then 3. The checked cast throws OverflowException instead of wrapping when the
                // result is outside the int range.
                StdNumWide[0] = checked((int)Math.Round(GeneralMath.Round(oGlass.DOWidth / GestaltModuleSize, 0.0f, GeneralMath.RoundDirection.RoundUp)));
                // The same rule applies to DOHeight, so a height of 40 gives exactly 4 with
                // nothing to round.
                StdNumHigh[0] = checked((int)Math.Round(GeneralMath.Round(oGlass.DOHeight / GestaltModuleSize, 0.0f, GeneralMath.RoundDirection.RoundUp)));
                valid = true;
            }
            return valid;
        }
        /// <summary>
        /// Through the ref parameter it overwrites only the pattern type, the AllDOsSame flag, the
        /// division type and start point, the octagon rule, the wide-high reference and the two
        /// light-speed offsets. Every other field in CustomJoinery keeps its incoming value, and
        /// the return value is a copy of the updated struct. The settings written don't depend on
        /// oGlassRef.
        /// </summary>
        private JoineryInfo GetJoineryType(ref JoineryInfo CustomJoinery, Glass oGlassRef)
        {
            CustomJoinery.PatternType = PatternTypes.Diamond;
            CustomJoinery.AllDOsSame = false;
            CustomJoinery.DivisionType = DivisionType.Equal_Daylights;
            CustomJoinery.DivisionStartPoint = DivisionStartPointEnum.Daylight_Opening;
            CustomJoinery.OctagonDivision = OctagonDivisionType.FollowDivisionType;
            CustomJoinery.WideHighReference = WideHighReference.Daylight_Opening;
            // The light-speed offsets are read from Grilleapp when this runs, so a later change
            // there doesn't reach a JoineryInfo that was already filled.
            CustomJoinery.LightSpeedHeightOffset = Grilleapp.LightSpeedOffsetHead;
            CustomJoinery.LightSpeedWidthOffset = Grilleapp.LightSpeedOffsetSide;
            return CustomJoinery;
        }
        private void ValidateGAIandGlass(ref bool[] Valid)
        {
        }

        private void SetCompanyDefaults(Glass oGlass)
        {
        }

        private object CustomReorderGlass(Window window, GlassList CurrentGlassOrder)
        {
            object CustomReorderGlassRet = default;
            return CustomReorderGlassRet;
        }

        private object CustomizePreviousBars(Glass oglass, Window window, GrilleBarList DefaultPrevGBs, JoineryInfo JoineryI)
        {
            object CustomizePreviousBarsRet = default;
            return CustomizePreviousBarsRet;
        }
        /// <summary>
        /// Builds the key from the pattern's ID text, the literal CustomProperty and the property
        /// name. For example, an ID of 7 and the name Width give the key 7CustomPropertyWidth. It
        /// returns null when the bag is Nothing or the stored entry is Nothing. A null
        /// SourceGrillePattern throws NullReferenceException on the PropertyBag access.
        /// </summary>
        public static object GetCustomGrillePatternProperty(AGrillePattern SourceGrillePattern, string PropertyName)
        {
            if (!Information.IsNothing(SourceGrillePattern.PropertyBag))
            {
                // GetObjectValue returns a boxed copy when the stored entry is a boxed value type,
                // so changes to the returned object don't touch the bag's copy.
                var RetVal = RuntimeHelpers.GetObjectValue(SourceGrillePattern.PropertyBag[SourceGrillePattern.ID.ToString() + "CustomProperty" + PropertyName]);
                if (!Information.IsNothing(RuntimeHelpers.GetObjectValue(RetVal)))
                {
                    return RetVal;
                }
            }
            return null;
        }
    }
}
