/*
 * Defines the nested setting types for the GP10 grille pattern and the standard-hub path that
 * turns a data-table lookup into custom-specify bar positions on a glass. UseStandardHub copies
 * answers from the glass questions into a HubSettings value and returns whether the standard hub
 * applies. SetStandardHubSettings then settles the lookup shape and key and fills HubValues from
 * the window's data access. StandardHubDivisionCalculations turns those values into Vertical and
 * Horizontal Specify answers and adjusts a JoineryInfo. HubSettings and JoineryInfo are structs
 * passed by ref between these steps, so each step relies on fields an earlier one set, and
 * ResetCSQuestions clears old specify answers before new ones are written.
 */
using System;
using System.Linq;
using System.Collections;
using System.Collections.Generic;
using TormeVex;
using Microsoft.VisualBasic;
using Microsoft.VisualBasic.CompilerServices;

namespace WeltaRia.GrillePattern
{
    public partial class GP10 : clsGrillePattern
    {
        public struct AnswerStructure
        {
            public string Name;
            public bool Visible;
            public float FloatValue;
        }
        /// <summary>
        /// ScallopThenSpoke is the 0 member, so a zero-initialised ScallopBar.order reads as
        /// ScallopThenSpoke rather than SpokeThenScallop.
        /// </summary>
        public enum BarOrder
        {
            SpokeThenScallop = 5,
            ScallopThenSpoke = 0
        }

        public enum BringThroughOptions
        {
            MustMatch = 0,
            HorizontalVaries = 1,
            VerticalVaries = 2
        }

        /// <summary>
        /// None is 0, so CompSegment.Orientation is None until a segment is assigned a side.
        /// </summary>
        public enum CSOrientation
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

        public enum CheckRailSetups
        {
            Vertical = 0,
            Horizontal = 1,
            VerticalAndHorizontal = 2,
            SelectperBar = 3
        }

        public enum ClosedHubTypes
        {
            ClosedHub = 0,
            Connector = 1
        }
        /// <summary>
        /// Groups a component's source segment with its joinery and cut angles, end points, length
        /// and rotated outside bounds, so one value can be handed between geometry steps. Being a
        /// struct, it is copied on every assignment, and changes made to a copy do not reach the
        /// original.
        /// </summary>
        public struct CompSegment
        {
            #region variable declaration
            public SegmentList SegList;
            public ISegment Seg;
            public GP10.CSOrientation Orientation;
            public LineSegment LineSeg;
            public RadiusSegment RadSeg;
            public double JoineryStartAngle;
            public double JoineryEndAngle;
            public double StartCutAngle;
            public double EndCutAngle;
            public Point StartPoint;
            public Point EndPoint;
            public double CompLength;
            public float OSRadius; // if Radius, otherwise 0
            public float ISRadius; // if Radius, otherwise 0
            public double RadiusStartAngle; // if Radius, otherwise 0
            public double RadiusEndAngle; // if Radius, otherwise 0
            public double RadiusSweepAngle; // if Radius, otherwise 0
            // if MOD selected MIN and MAX of Outside Bounds of rotated component
            public float OAWidth;
            public float OAHeight;
            public float OAStartX;
            public float OAStartY;
            public RadiusBox RadiusBox;
            #endregion

        }

        /// <summary>
        /// Float values for the sill, side and head edges in two groups, one with names ending in O
        /// and one ending in T, plus one ConstructionType per shape edge. A zeroed instance has
        /// every ConstructionType at Miter, the 0 member, and every float at 0.
        /// </summary>
        public struct CompSettings
        {
            #region variable declaration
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
            #endregion

        }

        public enum ConstructionType
        {
            Miter = 0,
            LapSillThrough = 1,
            LapHeadThrough = 2,
            LapSideThrough = 3
        }

        public enum CustomSpecifyDirections
        {
            LeftToRight_BottomToTop_Only = 0,
            LeftToRight_TopToBottom_Only = 1,
            All = 2
        }

        public enum DivisionStartPointEnum
        {
            Daylight_Opening = 0,
            Glass = 1
        }

        public enum DivisionType
        {
            Equal_Daylights = 0,
            Equal_CenterLines = 1
        }

        /// <summary>
        /// Entries in JoineryInfo.EllipseBarOverrideSettings. StandardHubDivisionCalculations adds
        /// one only when at least one radius is positive, and in an entry it adds, a zero radius is
        /// one the hub lookup gave no positive value for.
        /// </summary>
        public struct EllipticalBarOverrideSettings
        {
            public float StaticMinorRadius;
            public float StaticMajorRadius;
        }

        /// <summary>
        /// FollowMinorRadCenterYonSprLine is 0 and so the default of
        /// JoineryInfo.EllipticalCalculationMethod; the standard hub path overrides it with
        /// RotatedPlyCurve.
        /// </summary>
        public enum EllipticalCalculationOptions
        {
            FollowMinorRadCenterYonSprLine = 0,
            Standard = 1,
            RotatedPlyCurve = 2,
            Proportion_from_Frame = 3
        }

        public enum HubType
        {
            None = 0,
            OpenHub = 1,
            SplitHub = 2,
            SolidHub = 3,
            SplitHubWithSolidHub = 4,
            SmallOpenHub = 5
        }

        /// <summary>
        /// Hub dimensions filled by HubSettings.LookupStandardHubSettings. Each field stays 0
        /// unless its lookup returned a positive number, and StandardHubDivisionCalculations treats
        /// a zero HubHeight, MinorRadius or MajorRadius as absent. The lookup never sets
        /// MinorRadiusBrabeRenYOffset or InsideRadius.
        /// </summary>
        private struct HubValues
        {
            public float MinorRadius;
            public float MajorRadius;
            public float MinorRadiusBrabeRenYOffset;
            public float InsideRadius;
            public float CenterToCenterHubWidth;
            public float HubHeight;
        }

        /// <summary>
        /// Glass is 0 here while Daylight_Opening is 0 in DivisionStartPointEnum, and
        /// Daylight_Opening is 5 here, so values of the two enums cannot be cast into each other by
        /// number.
        /// </summary>
        public enum InternalStartPointEnum
        {
            Glass = 0,
            Daylight_Opening = 5
        }

        public enum MatchTopEdgeDLO_ApplyUpperLitesRoundingEnum
        {
            Standard_RoundDown = 0,
            RoundDown_at_75 = 1
        }
        public enum OvalSpokeOrientation
        {
            Normal = 0,
            AlwaysAtMjrAxis = 5,
            AlwaysAtMnrAxis = 10,
            UseSpokeConfigurationQuestion = 15
        }

        /// <summary>
        /// Sunburst is 0 and is what JoineryInfo.PatternTypeInfo holds until it is set; no members
        /// use 2 to 4.
        /// </summary>
        public enum PatternType
        {
            Sunburst = 0,
            Scallops = 1,
            Prairie = 5,
            Ladder = 6
        }

        public struct PrairieSetup
        {
            public float PrairieSize;
            public float MinPrairieSize;
        }

        public struct QtsQuestionList
        {
            public ArrayList alQTS;
        }
        /// <summary>
        /// Answers is an untyped ArrayList and is null in a default instance, so it has to be
        /// created before anything is added.
        /// </summary>
        public struct QuestionStructure
        {
            public string Name;
            public QuestionTypes QuestionType;
            public bool Visible;
            public ArrayList Answers;
        }

        /// <summary>
        /// OutsideToInside is 5 and InsideToOutside is 10, so numeric order does not follow
        /// declaration order; Normal is 0 and the default.
        /// </summary>
        public enum RadiusBarAlignments
        {
            Normal = 0,
            InsideToOutside = 10,
            OutsideToInside = 5
        }

        public struct RadiusBox
        {
            public Point StartPoint;
            public Point EndPoint;
        }

        /// <summary>
        /// No member is 0, so a zeroed JoineryInfo.EyebrowRadiusDivisionType holds a value matching
        /// none of these names until it is set; the standard hub path sets EqualDivision.
        /// </summary>
        public enum RadiusDivisionType
        {
            Standard = 1,
            Parallel_To_Head = 2,
            EqualDivision = 3
        }

        public enum RectangleShapeTypes
        {
            RectangleOnly = 0,
            AllowAllShapes = 1
        }
        /// <summary>
        /// RoundAllValues is 0, so JoineryInfo.CustomSpecifyRounding defaults to it; the standard
        /// hub path sets NoRound.
        /// </summary>
        public enum RoundEnum
        {
            RoundAllValues = 0,
            OnlyRoundUnchangedValues = 1,
            NoRound = 2
        }

        /// <summary>
        /// A default instance has ScallopCorner and ScallopToSpoke at Centered and order at
        /// ScallopThenSpoke, all the 0 members, with every distance and arc limit at 0.
        /// </summary>
        public struct ScallopBar
        {
            public ScallopJoinery ScallopCorner;
            public ScallopJoinery ScallopToSpoke;
            public float ScallopDistFromDLO;
            public float RadiusToRadiusMin;
            public float RadiusToRadiusMinDefault;
            public float MaxArc;
            public float MinArc;
            public BarOrder order;
            public baseGrilleStructure ScallopStruct;
        }

        public enum ScallopJoinery
        {
            Centered = 0,
            LappedToSpoke = 2,
            LappedToSill = 4,
            LappedToHead = 5,
            TwoCutCentered = 7,
            OneCutSide = 10,
            OneCutSill = 15
        }

        public struct ScallopPoint
        {
            public float Barangle;
            public float x;
            public float y;
        }

        public struct SmallOpenHubValueSettings
        {
            public float HubRadius;
            public float EllipseHubMinorRadius;
            public float EllipseHubMajorRadius;
            public float EllipseHubWidth;
            public float EllipseHubHeight;
            public float EllipseHubCenterYDropDistance;
            /// <summary>
            /// True as soon as either HubRadius or EllipseHubWidth is positive; the ellipse radii,
            /// height and drop are not checked. For example HubRadius 0 and EllipseHubWidth 4 gives
            /// true, while only EllipseHubMajorRadius set gives false.
            /// </summary>
            public bool SmallOpenHubValid
            {
                get
                {
                    bool functionReturnValue = default;
                    if (HubRadius > 0 || EllipseHubWidth > 0)
                    {
                        return true;
                    }
                    return functionReturnValue;
                }
            }
        }

        public struct SolidHubSettings
        {
            public bool CustomSpecifySolidHubValid;
            public float SolidHubRadius;
            public bool SolidHubValid;
            public float SolidHubMjrRadius;
            public float SolidHubMnrRadius;
            public float SolidHubWidth;
            public float SolidHubHeight;
            public float SolidHubOffsetFromDO;
            public float SolidHubXOffsetFromDO;
            public bool SolidHubEqualDO;
            public bool SolidHubEqualDOwithNoLowerOnly;

            public SolidHubTypes SolidHubType;
            public bool SplitSolidHubValid;
            public bool MultiRadiusValid;
            public bool NoInternalSolidHub;
        }

        public enum SolidHubTypes
        {
            TrueRadius = 0,
            Elliptical = 1
        }
        public enum SpecifyHubOptions
        {
            NoHubSpecify = 0,
            StandardsOnly = 1,
            Always = 2
        }

        /// <summary>
        /// No member is 0, so a default SpokeAngleType matches none of these names until a value is
        /// assigned.
        /// </summary>
        public enum SpokeAngleType
        {
            // All Spokes are equal specific Angle
            EqualAngle = 1,
            EqualArchLengths = 2,
            // Evenly angles the arch lengths looking at Key to Corner or X Corner location
            EqualArchLengthsFromCorner = 5,
            Specified = 10,
            EqualArchOnArc = 15
        }
        public enum SpokeJoinery
        {
            StandardSpoke = 0,
            Array = 2,
            Arrayed_To_Center = 3,
            Arrayed_From_Sill = 10,
            Arrayed_From_Inside_Hub = 11
        }

        /// <summary>
        /// Segs is null in a default instance and must be allocated before use; each StaticSeg also
        /// carries its own BarNumber as a float beside the int BarNum here.
        /// </summary>
        public struct StaticOvalBars
        {
            //list of segments and joineries
            public int BarNum;
            public StaticSeg[] Segs;
        }

        public struct StaticSeg
        {
            public float Radius;
            public float XOffset;
            public float Yoffset;
            public float SweepAngle;
            public float BarNumber;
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

        public enum VerticalAlignmentOptions
        {
            Standard_True_Alignment = 0,
            Adjusted_Alignment_For_Non_Symmetrical_Alignment = 5
        }

        public enum WideHighReference
        {
            Daylight_Opening = 0,
            Number_Of_Bars = 1
        }
        /// <summary>
        /// Bundles the options that drive joinery and layout for one glass. It is a struct, so
        /// methods that change it, such as StandardHubDivisionCalculations, take it by ref, and
        /// arrays in it are null until filled.
        /// </summary>
        public struct JoineryInfo
        {
            //  Specific Sunburst or Scallops
            public ScallopBar ScallopJoinery;
            public PatternType PatternTypeInfo;
            public bool AlternatingSpokesValid;
            public bool CenterVerticalContinuous;
            public bool ScallopConfigValid;
            public PrairieSetup PrairieConfig;
            //  Rotational offset input to calculation methods.
            public float SPO;
            public float SPOx;
            public float APO;
            public float APOx;
            public float Radius_Center_Point_Offset;
            public float Radius_Center_Point_Offset_Y;
            public float Arrayed_From_Inside_Hub_DLO_Offset;

            public SpokeJoinery SpokeJoinery;
            //  StdSpoke and Arrayed Spokes
            public float SpokeJoineryStemWidth;
            public SpokeAngleType SpokeAngleType;
            //  Spokes Ovality Setup
            public OvalSpokeOrientation OvalSpokes;
            public bool DoNotDrawSpokes;
            public bool NoSpokesValid;
            public double[] StaticSpokeAngles;
            //  Open Hub #2 Setup
            public bool OpenHub2Valid;
            public bool MinorRadCenterYonSprLine;
            public EllipticalCalculationOptions EllipticalCalculationMethod;
            public float EllipticalCalculation_Proportion_Offset;
            public float SmallOpenHubRadius;
            public SmallOpenHubValueSettings SmallOpenHubSettings;
            public SolidHubSettings SolidhubSettings;

            //  Internal Setup
            public float InternalBarThickness;
            public bool InternalDrawn2InsideSpacer;
            public float InternalInsideSpacerOffset;
            public InternalStartPointEnum InternalSpacerOffsetPoint;

            //Meeting Rails
            public baseGrilleStructure ExteriorGrilles;
            public baseGrilleStructure InteriorGrilles;
            public baseGrilleStructure InternalGrilles;

            public bool TreatOpenHubAsSplit;

            public float SpringlineBarOffset;
            public bool VertToSpringline;
            public bool LadderSpringline;
            public bool SprLineTypesVisible;

            //  Eyebrow Bar Spacing - % of Curve, % of X, Mult's
            public RadiusDivisionType EyebrowRadiusDivisionType;
            public float EyebrowMultiplier;
            public float EllipseMultiplier;
            public float MinEyebrowRadiusRise;
            // Ovality setup
            public bool EllipticalBarValid;
            // Eyebrow routing priority
            public RadiusBarAlignments RadiusBarAlignmentPriority;
            public bool UseStaticOvalBars;
            public bool UseStaticOvalSolidHubs;
            public staticOvalOrientation StaticOvalBarOrientation;
            public StaticOvalBars[] StaticOvalBars;
            public DivisionType DivisionType;
            public DivisionStartPointEnum DivisionStartPoint;
            public float LightSpeedHeightOffset;
            public float LightSpeedWidthOffset;
            //Hubs Types
            public ClosedHubTypes ClosedHubType;
            public WideHighReference WideHighReference;
            //Surround Settings
            public SurroundSettings SurroundSettings;
            //CustomSpecify
            public bool CustomSpecifyValid;
            public RoundEnum CustomSpecifyRounding;
            public bool TESTINGCustomSpecify;
            public bool AlwaysUseCustomSpecify;
            public CustomSpecifyDirections CustomSpecifyDirectionApplicable;
            public SpecifyHubOptions SpecifyHubWidth;
            public float[] HubWidthSpecifyValues;
            //'Slenderize-Y Settings
            public bool LockMultiDLODivisionType;
            public bool LowerRectangleYes_NoValid;
            public float LowerRectangleMinimumDLOLegHeight;
            public bool UnlockLowerPattern;

            //Reorder Glass
            public bool Door;
            public bool ReorderGlass;

            //Bring Through
            public BringThroughOptions BringThroughOption;
            //'MatchTopEdgeDLO(Eyebrow Floating)
            public bool MatchTopEdgeDLO;
            public float MatchDLOOffset;
            public MatchTopEdgeDLO_ApplyUpperLitesRoundingEnum MatchTopEdgeDLO_ApplyUpperLitesRounding;
            //'VerticalAlignment (Only for Non-Symmetrical Arch Bar Usage, leave other instances alone as we will modify appropriately in the main code)
            public VerticalAlignmentOptions VerticalAlignment;
            //'Ellipticals
            public bool EllipseRotatedPlycurve;
            //'Ellipticals
            public bool EllipseAsEyebrowSpokeAngle;
            public float EllipseCenterYDropDistance;
            /// <summary>
            /// Backing field for the override map; stays null until the property is first read or
            /// assigned.
            /// </summary>
            private Dictionary<int, EllipticalBarOverrideSettings> _EllipseBarOverrideSettings;
            /// <summary>
            /// Keys are bar numbers; StandardHubDivisionCalculations keys its entry by
            /// NumberOfRadius rounded to an int. Because JoineryInfo is a struct, copies taken
            /// before the first read each build their own dictionary, while copies taken after it
            /// share one instance, so adds through one show in the others.
            /// </summary>
            public Dictionary<int, EllipticalBarOverrideSettings> EllipseBarOverrideSettings
            {
                get
                {
                    // Dictionary Overrides with Key Value based on Grille Data array based bar number and the Settings for Minor and Major Axis length.
                    if (_EllipseBarOverrideSettings == null)
                    {
                        _EllipseBarOverrideSettings = new Dictionary<int, EllipticalBarOverrideSettings>();
                    }
                    return _EllipseBarOverrideSettings;
                }
                // Null is accepted here; the next read then replaces it with a new empty
                // dictionary.
                set
                {
                    _EllipseBarOverrideSettings = value;
                }
            }
            //'Offsets
            public bool RoundBarXLocationsfromGlass;
            public bool RoundBarYLocationsfromGlass;
            public float RoundBarLocationsTolerance;
            public float MinimumSpokeAngle;
            public bool QtrRoundSpokeToDO;
            //'Sill
            public bool SillSupport;
            public int NumberOfHubDivisions;
            public TDLSettingsStructure TDLSettings;
            public bool RectangleAppliedasSunburst;
            public float RectangleAppliedasSunburst_OutSideRadiusDrop;
            public float RectangleAppliedasSunburst_OutsideRadiusOffset_at_Side;
            public float RectangleAppliedasSunburst_SpringlineOffset;

            // Checkrail
            public float CheckrailThickness;
            public CheckRailSetups CheckrailSetup;
            public bool HasCheckrail;
            public float InternalBarThickness_Checkrail;

          
            public float MinDLODistance;
            public float MinDLODistance_First;
        }
        /// <summary>
        /// Working state for the standard hub path: answers copied from the glass questions, the
        /// window and glass in use, the looked-up HubValues and the division area. Its methods
        /// write into its own fields, so their results are kept only when called on a variable or
        /// ref parameter, not on a copy.
        /// </summary>
        private struct HubSettings
        {
            public float Hub1Width;
            public string GDT;
            public float NumberOfSpokes;
            public string HubType;
            public float NumberOfRadius;
            public string RadiusBarType;

            /// <summary>
            /// Set to true by LookupStandardHubSettings as soon as any looked-up value is positive;
            /// nothing shown sets it back to false.
            /// </summary>
            public bool _ValidStandardHub;
            /// <summary>
            /// Optional third part of the lookup row key; SetStandardHubSettings fills it with a
            /// width range for some shapes.
            /// </summary>
            public string ExtraLookupParam;

            public AWindow window;
            public Glass oGlass;
            public WindowTypes _HubShape;
            private HubValues _HubValues;
            private List<float> _HubSizes;
            /// <summary>
            /// Division area size and start; a width or height of 0 makes
            /// StandardHubDivisionCalculations fetch it with GetDOWidth or GetDOHeight.
            /// </summary>
            public float DivWidth;
            public float DivStartX;
            public float DivStartY;

            public float DivHeight;
            /// <summary>
            /// Zero counts as unset: the first read with a glass present copies oGlass.GlassShape
            /// into the field. Since the getter writes the field, a read through a copy of the
            /// struct leaves the original unset.
            /// </summary>
            public WindowTypes HubShape
            {
                get
                {
                    if (_HubShape == 0 && oGlass != null)
                    {
                        _HubShape = oGlass.GlassShape;
                    }
                    return _HubShape;
                }
                set
                {
                    _HubShape = value;
                }
            }

            public bool ValidStandardHub
            {
                get
                {
                    return _ValidStandardHub;
                }
                set
                {
                    _ValidStandardHub = value;
                }
            }
            public HubValues HubValues
            {
                get
                {
                    return _HubValues;
                }
                set
                {
                    _HubValues = value;
                }
            }

            /// <summary>
            /// Fetches one named hub value through the window's data access, using a row key of
            /// "GAI &lt;GAI&gt;, &lt;HubShape&gt;" with ", &lt;ExtraLookupParam&gt;" added when
            /// present and a column of "&lt;BarThickness&gt; Bar Thickness". For example GAI 5,
            /// EyebrowShape, extra "HubRange &lt;90" and thickness 0.75 give "GAI 5, EyebrowShape,
            /// HubRange &lt;90" and "0.75 Bar Thickness". Without a window or grille application
            /// nothing is looked up and an empty string comes back.
            /// </summary>
            private string LookupStandardHubSetting(string HubSetting)
            {
                string LookupList;
                string LookupPattern;
                string LookupColumn;

                string LookupDefault = "252";
                string LookupValue = null;

                LookupList = HubSetting;
                LookupPattern = "-";
                LookupColumn = "-";

                if (window != null && window.Grilleapp != null)
                {
                    LookupPattern = "GAI " + Conversions.ToString(window.Grilleapp.GAI) + ", " + (HubShape.ToString());
                    // Strings.Len counts null as length 0, so a null ExtraLookupParam leaves the
                    // key with two parts.
                    if (Strings.Len(ExtraLookupParam) > 0)
                    {
                        LookupPattern = LookupPattern + ", " + ExtraLookupParam;
                    }
                    LookupColumn = window.Grilleapp.BarThickness.ToString() + " Bar Thickness";
                    LookupValue = window.DataAccess.LookupAttribute(LookupList, LookupPattern, LookupColumn, LookupDefault);
                }
                // A null or empty lookup result also reaches the empty-string return, which
                // callers read as no value.
                if (Strings.Len(LookupValue) > 0)
                {
                    return LookupValue;
                }
                return "";
            }
            /// <summary>
            /// Picks the setting names from HubShape: half round and quarter ellipse look up width
            /// and height; transom and head circles look up width, minor radius, major radius and
            /// height; elliptical looks up width and height; any other shape looks up width only.
            /// Results come back through _HubValues and ValidStandardHub; the returned object is
            /// always null.
            /// </summary>
            public object LookupStandardHubSettings()
            {
                List<string> Lists = new List<string>();
                switch (HubShape)
                {
                    case WindowTypes.SingleHalfRound:
                    case WindowTypes.QuarterEllipse:
                        Lists.Add("StandardHubWidth");
                        Lists.Add("StandardHubHeight");
                        break;
                    case WindowTypes.SingleTransomCircle:
                    case WindowTypes.SingleHeadCircle:
                        Lists.Add("StandardHubWidth");
                        Lists.Add("StandardHubMnrRadius");
                        Lists.Add("StandardHubMjrRadius");
                        Lists.Add("StandardHubHeight");
                        break;
                    case WindowTypes.Elliptical:
                        Lists.Add("StandardHubWidth");
                        Lists.Add("StandardHubHeight");
                        break;
                    default:
                        Lists.Add("StandardHubWidth");
                        break;
                }


                object Value = null;
                string temp;
                foreach (string h_loopVariable in Lists)
                {
                    temp = LookupStandardHubSetting(h_loopVariable);

                    // A value is used only if it is non-empty, numeric and above 0, so a zero,
                    // negative or text result leaves its HubValues field unchanged and does not
                    // mark the hub valid. For example "3.5" for StandardHubWidth sets
                    // CenterToCenterHubWidth to 3.5.
                    if (Strings.Len(temp) > 0 && Versioned.IsNumeric(temp) == true && Conversions.ToSingle(temp) > 0)
                    {

                        switch (h_loopVariable)
                        {
                            case "StandardHubSize":
                            case "StandardHubWidth":
                                _HubValues.CenterToCenterHubWidth = Conversions.ToSingle(temp);
                                ValidStandardHub = true;
                                break;
                            case "StandardHubHeight":
                                _HubValues.HubHeight = Conversions.ToSingle(temp);
                                ValidStandardHub = true;
                                break;
                            case "StandardHubMnrRadius":
                                _HubValues.MinorRadius = Conversions.ToSingle(temp);
                                ValidStandardHub = true;
                                break;
                            case "StandardHubMjrRadius":
                                _HubValues.MajorRadius = Conversions.ToSingle(temp);
                                ValidStandardHub = true;
                                break;
                            default:
                                break;
                        }
                    }

                }
                return Value;
            }
        }

        /// <summary>
        /// Stores the glass and window in HubSettings and copies the spoke count, division type,
        /// radius bar count, hub type and radius bar type from the glass's current answers. A
        /// missing question or one with no current answer leaves its field as it was, so a fresh
        /// HubSettings keeps NumberOfRadius at 0. With a null glass or window nothing is copied and
        /// the result is false.
        /// </summary>
        private bool UseStandardHub(Glass oGlass, AWindow Window, ref HubSettings HubSettings, bool CheckForAllow = false)
        {
            if (oGlass != null && Window != null)
            {
                HubSettings.window = Window;
                HubSettings.oGlass = oGlass;

                // pull in values from the glass questions
                Question NumberOfSpokesQues = oGlass.Questions["Number of Spokes"];
                if (NumberOfSpokesQues != null && NumberOfSpokesQues.CurrentAnswer != null)
                {
                    HubSettings.NumberOfSpokes = NumberOfSpokesQues.CurrentAnswer.FloatValue;
                }
                NumberOfSpokesQues = oGlass.Questions["Grille Division Type"];
                if (NumberOfSpokesQues != null && NumberOfSpokesQues.CurrentAnswer != null)
                {
                    HubSettings.GDT = NumberOfSpokesQues.CurrentAnswer.BackendName;
                }
                NumberOfSpokesQues = oGlass.Questions["Number of Radius Bars"];
                if (NumberOfSpokesQues != null && NumberOfSpokesQues.CurrentAnswer != null)
                {
                    HubSettings.NumberOfRadius = NumberOfSpokesQues.CurrentAnswer.FloatValue;
                }
                NumberOfSpokesQues = oGlass.Questions["Hub Type"];
                if (NumberOfSpokesQues != null && NumberOfSpokesQues.CurrentAnswer != null)
                {
                    HubSettings.HubType = NumberOfSpokesQues.CurrentAnswer.BackendName;
                }
                NumberOfSpokesQues = oGlass.Questions["Radius Bar Type"];
                if (NumberOfSpokesQues != null && NumberOfSpokesQues.CurrentAnswer != null)
                {
                    HubSettings.RadiusBarType = NumberOfSpokesQues.CurrentAnswer.BackendName;
                }
                // True only when the division type is not "Custom Specify", there is at least one
                // radius bar and the hub type is not "Solid Hub". A null GDT matches no case and
                // takes the default branch, like any other division type.
                string temp = HubSettings.GDT;
                switch (temp)
                {
                    case "Custom Specify":
                        break;
                    default:
                        if (HubSettings.NumberOfRadius >= 1)
                        {
                            string temp1 = HubSettings.HubType;
                            switch (temp1)
                            {
                                case "Solid Hub":
                                    break;
                                default:
                                    return true;
                            }
                        }
                        break;
                }
            }
            return false;
        }

        /// <summary>
        /// Settles the shape used for the lookup, adds a width-range key for some shapes, then runs
        /// LookupStandardHubSettings so HubValues and ValidStandardHub are filled. It reads
        /// oHubSettings.oGlass and oHubSettings.window, so these must be set first, as
        /// UseStandardHub does.
        /// </summary>
        private void SetStandardHubSettings(ref JoineryInfo tempJI, ref HubSettings oHubSettings, GrilleBarList PreviousVerticalBars)
        {

            oHubSettings.HubShape = GetFENMEROGlassShape(oHubSettings.oGlass, oHubSettings.window);
            // Circle shapes whose Radius Bar Type answer is "Normal" are looked up as
            // SingleHalfRound, so they share that shape's table rows and its width-and-height
            // setting list.
            switch (oHubSettings.HubShape)
            {
                case WindowTypes.SingleTransomCircle:
                case WindowTypes.DoubleTransomCircle:
                case WindowTypes.SingleHeadCircle:
                case WindowTypes.DoubleHeadCircle:
                    Question RadiusBar = oHubSettings.oGlass.Questions["Radius Bar Type"];
                    if (RadiusBar != null && RadiusBar.CurrentAnswer != null && RadiusBar.CurrentAnswer.BackendName == "Normal")
                    {
                        oHubSettings.HubShape = WindowTypes.SingleHalfRound;
                    }
                    break;
            }

            int temp;
            temp = oHubSettings.window.Grilleapp.GAI;

            // Only GAI 5 and 20 add the extra key, and only for eyebrow and quarter round shapes;
            // any other case leaves ExtraLookupParam as it was.
            switch (temp)
            {
                case 5:
                case 20:
                    switch (oHubSettings.HubShape)
                    {
                        case WindowTypes.EyebrowShape:
                        case WindowTypes.QuarterRound:
                            {
                                double temp1;
                                // Width falls into three ranges with exclusive upper bounds: 23.5
                                // gives "HubRange <24", 24 gives "HubRange <90" and 90 gives
                                // "HubRange >=90".
                                temp1 = window.Width;
                                if (temp1 < 24)
                                {
                                    oHubSettings.ExtraLookupParam = "HubRange <24";
                                }
                                else if (temp1 < 90)
                                {
                                    oHubSettings.ExtraLookupParam = "HubRange <90";
                                }
                                else
                                {
                                    oHubSettings.ExtraLookupParam = "HubRange >=90";
                                }
                                break;
                            }
                    }
                    break;
            }
            oHubSettings.LookupStandardHubSettings();
        }

        /// <summary>
        /// Turns the looked-up hub size into Custom Specify answers: it splits the division width
        /// into a hub column plus equal columns, writes each column width to a "Vertical Specify n"
        /// question, does the same for rows when a hub height exists, stores any hub radii as an
        /// ellipse override and fixes rounding, elliptical and eyebrow options on TempJI. Nothing
        /// happens unless the glass is set and ValidStandardHub is true.
        /// </summary>
        private void StandardHubDivisionCalculations(ref JoineryInfo TempJI, ref HubSettings oHubSettings)
        {
            int NumberHigh = 0;
            int NumberWide = 0;
            int LitesHigh = 0;
            int CenterWDO;
            int CenterHDO;
            int Loop0;

            EllipticalBarOverrideSettings Settings = default;

            float LoopWHIndex;
            float BarThickness;
            float HubWidth;
            int DOBarNumber;
            float MyCalcWidth;
            float prev;
            float CurrentPriorOffsetWO;
            List<float> MyWO_List;
            float CurrentPriorOffsetHO;
            MyWO_List = new List<float>();

            CurrentPriorOffsetWO = 0;
            BarThickness = 0;
            HubWidth = 0;
            MyCalcWidth = float.MaxValue;
            DOBarNumber = 0;
            prev = 0;

            if (oHubSettings.oGlass != null)
            {
                if (oHubSettings.ValidStandardHub)
                {
                    if (oHubSettings.DivWidth == 0)
                    {
                        // A DivWidth already set by the caller is kept; only 0 triggers a fresh
                        // measurement, which also fills DivStartX.
                        GetDOWidth(oHubSettings.oGlass, window, ref oHubSettings.DivStartX, ref oHubSettings.DivWidth, ref TempJI);
                    }
                    // Seeded with NumberOfRadius * 2 + 1, e.g. 2 radius bars give 5. The count is
                    // passed by ref, so the value used below is whatever GetNumberLitesWideHigh
                    // leaves in it, and LitesHigh is filled by the same call.
                    DOBarNumber = (int)System.Math.Round((double)(oHubSettings.NumberOfRadius * 2 + 1));
                    GetNumberLitesWideHigh(oHubSettings.oGlass, ref DOBarNumber, ref LitesHigh, ref TempJI);
                    BarThickness = oHubSettings.window.Grilleapp.BarThickness;
                    HubWidth = oHubSettings.HubValues.CenterToCenterHubWidth;
                    // Columns other than the hub share what is left after the hub and N - 2 bars:
                    // with DivWidth 40, hub 10, bar 1 and N 5, (40 - 10 - 3) / 4 gives 6.75. Left
                    // and Right facing glass also gives up half a bar, giving (40 - 10 - 0.5 - 3)
                    // / 4 = 6.625.
                    HubWidth = (oHubSettings.DivWidth - (oHubSettings.HubValues.CenterToCenterHubWidth) - (BarThickness * (DOBarNumber - 2))) / (DOBarNumber - 1);
                    switch (oHubSettings.oGlass.GlassFacing)
                    {
                        case FacingTypes.Left:
                        case FacingTypes.Right:
                            {
                                HubWidth = (oHubSettings.DivWidth - (oHubSettings.HubValues.CenterToCenterHubWidth) - (BarThickness / 2) - (BarThickness * (DOBarNumber - 2))) / (DOBarNumber - 1);
                                break;
                            }
                    }
                    // MyWO_List collects running offsets: the hub width first, then one end
                    // position per extra radius bar. In the example the start offset is 10 + 1 =
                    // 11 and the next entry is 2 * 6.75 + 11 + 1 = 25.5, after which the offset
                    // moves to 26.5. Left and Right facing glass adds one column width and half
                    // bars instead: 10.5, then 6.625 + 10.5 + 0.5 = 17.625.
                    MyWO_List.Add(oHubSettings.HubValues.CenterToCenterHubWidth);
                    CurrentPriorOffsetWO = (oHubSettings.HubValues.CenterToCenterHubWidth) + BarThickness;
                    switch (oHubSettings.oGlass.GlassFacing)
                    {
                        case FacingTypes.Left:
                        case FacingTypes.Right:
                            {
                                CurrentPriorOffsetWO = (oHubSettings.HubValues.CenterToCenterHubWidth) + (BarThickness / 2);
                                break;
                            }
                    }
                    // Runs NumberOfRadius - 1 times, so a single radius bar adds nothing after the
                    // hub entry.
                    for (Loop0 = 1; Loop0 <= (int)System.Math.Round((double)(oHubSettings.NumberOfRadius - 1)); Loop0++)
                    {
                        prev = (HubWidth * 2) + CurrentPriorOffsetWO + BarThickness;
                        switch (oHubSettings.oGlass.GlassFacing)
                        {
                            case FacingTypes.Left:
                            case FacingTypes.Right:
                                {
                                    prev = HubWidth + CurrentPriorOffsetWO + (BarThickness / 2);
                                    break;
                                }
                        }
                        MyWO_List.Add(prev);
                        CurrentPriorOffsetWO = prev + BarThickness;
                        switch (oHubSettings.oGlass.GlassFacing)
                        {
                            case FacingTypes.Left:
                            case FacingTypes.Right:
                                {
                                    CurrentPriorOffsetWO = prev + (BarThickness / 2);
                                    break;
                                }
                        }
                    }

                    // Custom specify is switched on for TempJI before the specify answers are
                    // written below.
                    TempJI.AlwaysUseCustomSpecify = true;
                    Question CurrentQuestion;
                    Answer CurrentAnswer;

                    CurrentQuestion = oHubSettings.oGlass.Questions["Custom Specify Type"];
                    if (CurrentQuestion != null)
                    {
                        CurrentAnswer = CurrentQuestion.Answers["Daylight Opening"];
                        // The quarter and head circle shapes pick the same "Daylight Opening"
                        // answer as the others, so every shape ends with that answer when it
                        // exists; a missing question or answer leaves the current answer alone.
                        switch (oHubSettings.HubShape)
                        {
                            case WindowTypes.QuarterRound:
                            case WindowTypes.QuarterEllipse:
                            case WindowTypes.SingleHeadCircle:
                                CurrentAnswer = CurrentQuestion.Answers["Daylight Opening"];
                                break;
                        }
                        if (CurrentAnswer != null)
                        {
                            CurrentQuestion.CurrentAnswer = CurrentAnswer;
                        }
                    }
                    {
                        bool withBlock = false;
                        // NumberWide and NumberHigh are filled by this call and bound the column
                        // and row loops below; withBlock is only a local ref argument.
                        GetNumberCSQuestionsVisibleWideHigh(oHubSettings.oGlass, ref NumberWide, ref NumberHigh, TempJI, ref withBlock);
                    }
                    // For odd counts this is the rounded-up half, which is the middle column, and
                    // for even counts it is the half. For example, 5 gives 3 and 4 gives 2.
                    CenterWDO = (int)System.Math.Round((double)GeneralMath.Round((float)(NumberWide / 2d), 0, GeneralMath.RoundDirection.Up));
                    // For quarter and head circle shapes the hub sits at an edge column: the last
                    // for Left facing glass and the first for Right facing; other facings keep the
                    // middle column.
                    switch (oHubSettings.HubShape)
                    {
                        case WindowTypes.QuarterRound:
                        case WindowTypes.QuarterEllipse:
                        case WindowTypes.SingleHeadCircle:
                            switch (oHubSettings.oGlass.GlassFacing)
                            {
                                case FacingTypes.Left:
                                    {
                                        CenterWDO = NumberWide;
                                        break;
                                    }
                                case FacingTypes.Right:
                                    {
                                        CenterWDO = 1;
                                        break;
                                    }
                            }
                            break;
                    }
                    CurrentPriorOffsetHO = 0;
                    // Clears every existing specify answer first, so columns or rows beyond
                    // NumberWide or NumberHigh keep no values from an earlier run.
                    ResetCSQuestions(oHubSettings.oGlass);
                    // Each column gets its own width rather than a running position, since
                    // CurrentPriorOffsetHO stays 0. The hub column gets the hub width, less half a
                    // bar for Right facing, and the others get HubWidth: in the example with
                    // CenterWDO 3, columns 1, 2, 4 and 5 get 6.75 and column 3 gets 10.
                    // LoopWHIndex is a float, and Conversions.ToString turns whole values into
                    // "1", "2" and so on.
                    for (LoopWHIndex = 1; LoopWHIndex <= NumberWide; LoopWHIndex++)
                    {
                        MyCalcWidth = 0;
                        switch (LoopWHIndex)
                        {
                            case var @case when @case == CenterWDO:
                                {
                                    MyCalcWidth = MyCalcWidth + (oHubSettings.HubValues.CenterToCenterHubWidth);
                                    switch (oHubSettings.oGlass.GlassFacing)
                                    {
                                        case FacingTypes.Right:
                                            {
                                                MyCalcWidth = MyCalcWidth - (BarThickness / 2);
                                                break;
                                            }
                                    }
                                    break;
                                }

                            default:
                                {
                                    MyCalcWidth = MyCalcWidth + (HubWidth);
                                    break;
                                }
                        }
                        CurrentQuestion = oHubSettings.oGlass.Questions["Vertical Specify " + Conversions.ToString(LoopWHIndex)];
                        if (CurrentQuestion != null)
                        {
                            CurrentQuestion.CurrentFloatValue = MyCalcWidth + CurrentPriorOffsetHO;
                            // The matching "Vertical Changed n" flag is "True" only for the first
                            // NumberOfRadius columns, e.g. columns 1 and 2 for 2 radius bars. A
                            // missing Specify question skips its Changed flag too.
                            CurrentQuestion = oHubSettings.oGlass.Questions["Vertical Changed " + Conversions.ToString(LoopWHIndex)];
                            if (CurrentQuestion != null)
                            {
                                CurrentQuestion.CurrentStringValue = "False";
                                if (LoopWHIndex <= oHubSettings.NumberOfRadius)
                                {
                                    CurrentQuestion.CurrentStringValue = "True";
                                }
                            }
                        }
                    }
                    // Rows are written only when the lookup gave a hub height; otherwise the
                    // horizontal answers stay as ResetCSQuestions left them.
                    if (oHubSettings.HubValues.HubHeight > 0)
                    {

                        if (oHubSettings.DivHeight == 0)
                        {
                            // As with the width, a DivHeight already set is kept and only 0 is
                            // measured, which also fills DivStartY.
                            GetDOHeight(oHubSettings.oGlass, window, ref oHubSettings.DivStartY, ref oHubSettings.DivHeight, ref TempJI);
                        }
                        HubWidth = oHubSettings.HubValues.HubHeight;

                        // HubWidth is reused as the row height: rows other than the hub split what
                        // is left after the hub height, half a bar and LitesHigh - 2 bars. With
                        // DivHeight 30, hub height 8, bar 1 and LitesHigh 3, (30 - 8.5 - 1) / 2
                        // gives 10.25. LitesHigh sets the size, while NumberHigh sets how many
                        // rows are written.
                        HubWidth = (oHubSettings.DivHeight - (oHubSettings.HubValues.HubHeight + (BarThickness / 2)) - (BarThickness * (LitesHigh - 2))) / (LitesHigh - 1);
                        // The hub row is always the first row, and it gets HubHeight less half a
                        // bar, e.g. 8 - 0.5 = 7.5.
                        CenterHDO = 1;
                        for (LoopWHIndex = 1; LoopWHIndex <= NumberHigh; LoopWHIndex++)
                        {
                            MyCalcWidth = 0;
                            switch (LoopWHIndex)
                            {
                                case var case1 when case1 == CenterHDO:
                                    {
                                        MyCalcWidth = MyCalcWidth + (oHubSettings.HubValues.HubHeight - BarThickness / 2);
                                        break;
                                    }

                                default:
                                    {
                                        MyCalcWidth = MyCalcWidth + HubWidth;
                                        break;
                                    }
                            }
                            CurrentQuestion = oHubSettings.oGlass.Questions["Horizontal Specify " + Conversions.ToString(LoopWHIndex)];
                            if (CurrentQuestion != null)
                            {
                                CurrentQuestion.CurrentFloatValue = MyCalcWidth + CurrentPriorOffsetHO;
                                CurrentQuestion = oHubSettings.oGlass.Questions["Horizontal Changed " + Conversions.ToString(LoopWHIndex)];
                                if (CurrentQuestion != null)
                                {
                                    CurrentQuestion.CurrentStringValue = "False";
                                    // Horizontal Changed flags use NumberOfRadius as their cutoff,
                                    // the same as the vertical ones.
                                    if (LoopWHIndex <= oHubSettings.NumberOfRadius)
                                    {
                                        CurrentQuestion.CurrentStringValue = "True";
                                    }
                                }
                            }
                        }
                    }


                    //------Ovality Setup------------

                    if (oHubSettings.HubValues.MinorRadius > 0)
                    {
                        // Only positive radii are copied, so an entry can carry one radius with
                        // the other left at 0.
                        Settings.StaticMinorRadius = oHubSettings.HubValues.MinorRadius;
                    }
                    if (oHubSettings.HubValues.MajorRadius > 0)
                    {
                        Settings.StaticMajorRadius = oHubSettings.HubValues.MajorRadius;
                    }
                    if ((Settings.StaticMajorRadius > 0) | (Settings.StaticMinorRadius > 0))
                    {
                        // Keyed by NumberOfRadius rounded to an int, e.g. 2 radius bars give key
                        // 2. Dictionary.Add throws ArgumentException if TempJI already holds an
                        // entry for that key.
                        TempJI.EllipseBarOverrideSettings.Add((int)System.Math.Round(oHubSettings.NumberOfRadius), Settings);
                    }

                    // These three settings are fixed for every standard hub, replacing whatever
                    // TempJI held.
                    TempJI.CustomSpecifyRounding = RoundEnum.NoRound;
                    TempJI.EllipticalCalculationMethod = EllipticalCalculationOptions.RotatedPlyCurve;
                    TempJI.EyebrowRadiusDivisionType = RadiusDivisionType.EqualDivision;
                }
            }
        }

        /// <summary>
        /// Walks "Vertical Specify 1", 2 and on until a number has no question, setting each value
        /// to 0 and its "Vertical Changed" flag to "False", then does the same for the Horizontal
        /// questions. Numbering must be unbroken, since questions after the first gap are left as
        /// they were. A null glass does nothing.
        /// </summary>
        private void ResetCSQuestions(Glass oGlass)
        {
            if (oGlass != null)
            {
                int LoopWHIndex;
                Question CurrentQuestion;
                LoopWHIndex = 1;
                CurrentQuestion = oGlass.Questions["Vertical Specify " + Conversions.ToString(LoopWHIndex)];
                while (CurrentQuestion != null)
                {
                    CurrentQuestion.CurrentFloatValue = 0;
                    CurrentQuestion = oGlass.Questions["Vertical Changed " + Conversions.ToString(LoopWHIndex)];
                    if (CurrentQuestion != null)
                    {
                        CurrentQuestion.CurrentStringValue = "False";
                    }
                    LoopWHIndex = LoopWHIndex + 1;
                    CurrentQuestion = oGlass.Questions["Vertical Specify " + Conversions.ToString(LoopWHIndex)];
                }
                LoopWHIndex = 1;
                CurrentQuestion = oGlass.Questions["Horizontal Specify " + Conversions.ToString(LoopWHIndex)];
                while (CurrentQuestion != null)
                {
                    CurrentQuestion.CurrentFloatValue = 0;
                    CurrentQuestion = oGlass.Questions["Horizontal Changed " + Conversions.ToString(LoopWHIndex)];
                    if (CurrentQuestion != null)
                    {
                        CurrentQuestion.CurrentStringValue = "False";
                    }
                    LoopWHIndex = LoopWHIndex + 1;
                    CurrentQuestion = oGlass.Questions["Horizontal Specify " + Conversions.ToString(LoopWHIndex)];
                }
            }
        }

        /// <summary>
        /// Pairs two points with a distance; the distance is stored as given and is not computed
        /// from the points here.
        /// </summary>
        private struct ComparePoint
        {
            private Point m_oPoint1;

            public Point Point1
            {
                get
                {
                    return m_oPoint1;
                }
                set
                {
                    m_oPoint1 = value;
                }
            }
            private Point m_oPoint2;

            public Point Point2
            {
                get
                {
                    return m_oPoint2;
                }
                set
                {
                    m_oPoint2 = value;
                }
            }
            private float m_fDistanceBetweenPoint;

            public float DistanceBetweenPoints
            {
                get
                {
                    return m_fDistanceBetweenPoint;
                }
                set
                {
                    m_fDistanceBetweenPoint = value;
                }
            }
        }

    }
}
