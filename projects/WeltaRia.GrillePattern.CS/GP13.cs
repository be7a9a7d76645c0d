/*
 * Holds the option enums and settings structs a grille pattern uses: per-edge component offsets
 * and joint styles, the geometry of one frame component, per-layer grille settings, surround
 * settings and the large JoineryInfo bundle. GetJoineryType builds a JoineryInfo for one glass. It
 * starts from an all-default value and fills a few flags, a Gothic radius and, when GAI is 5, the
 * surround values. It also relabels and locks questions on every glass in the class's glass list,
 * then hands the struct by ref to SetSpringlineBarSettings before returning it. The remaining
 * methods either forward to the library object or set fixed answers on one glass.
 */
using System;
using System.Drawing;
using System.Linq;
using Microsoft.VisualBasic;
using Microsoft.VisualBasic.CompilerServices;
namespace WeltaRia.GrillePattern
{
    public partial class GP13 : clsGrillePattern
    {
        /// <summary>
        /// Selects which custom-specify layout direction applies;
        /// JoineryInfo.CustomSpecifyDirectionApplicable holds the choice.
        /// </summary>
        public enum CustomSpecifyDirections : int
        {
            LeftToRight_BottomToTop_Only,
            LeftToRight_TopToBottom_Only,
            All
        }


        /// <summary>
        /// Joint style for one edge of a frame: Miter or one of three lap variants named after the
        /// sill, head and side; CompSettings picks one per edge and shape.
        /// </summary>
        public enum ConstructionType : int
        {
            Miter,
            LapSillThrough,
            LapHeadThrough,
            LapSideThrough
        }

        /// <summary>
        /// Per-edge values for rectangle, polygon and radius frames: paired O and T floats for
        /// sill, side, left side, right side and head, plus a ConstructionType for each named edge
        /// of each shape family.
        /// </summary>
        public struct CompSettings
        {
            // offset dist from the outside edge of the polygon To the inside edge of the piece (ie, = popening-rail length)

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
            /// Construction types are grouped by shape family: Rect for rectangles, Poly for
            /// polygon shapes and Rad for radius shapes.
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

        /// <summary>
        /// Geometry of one frame component: the source segment and its list, orientation, line or
        /// radius form, joinery and cut angles at both ends, endpoints, length, outer and inner
        /// radii with their angles, and overall bounds.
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
            /// <summary>
            /// System.Drawing.Point stores integer X and Y, so endpoints are whole numbers while
            /// CompLength and the angles are doubles.
            /// </summary>
            public Point StartPoint;
            public Point EndPoint;
            public double CompLength;
            public Single OSRadius;
            public Single ISRadius;
            public double RadiusStartAngle;
            public double RadiusEndAngle;
            public double RadiusSweepAngle;

            public float OAWidth;
            public float OAHeight;
            public float OAStartX;
            public float OAStartY;


            /// <summary>
            /// Corner points of a radius component, again as integer Points.
            /// </summary>
            public RadiusBox RadiusBox;
        }

        public enum WideHighReference : int
        {
            Daylight_Opening ,
            Number_Of_Bars 
        }



        /// <summary>
        /// Rounding mode for custom-specify values; JoineryInfo.CustomSpecifyRounding holds it.
        /// </summary>
        public enum RoundEnum : int
        {
            RoundAllValues,
            OnlyRoundUnchangedValues,
            NoRound
        }

        /// <summary>
        /// The integer values are written out, so reordering these members would not change the
        /// number each one casts to.
        /// </summary>
        public enum CheckRailSetups : int
        {
            Vertical = 0,
            Horizontal = 1,
            VerticalAndHorizontal = 2,
            SelectperBar = 3
        }


        /// <summary>
        /// The values jump from 0 to 5, so casting 1 through 4 gives values that have no name here.
        /// </summary>
        public enum InternalStartPointEnum
        {
            Glass = 0,
            Daylight_Opening = 5
        }
        public enum BringThroughOptions : int
        {
            MustMatch = 0,
            HorizontalVaries = 1,
            VerticalVaries = 2
        }

        /// <summary>
        /// None is the zero member, so a default CompSegment has an Orientation of None.
        /// </summary>
        public enum CSOrientation : int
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

        public struct TDLSettingsStructure
        {
            public bool HasTDLGlass;
            public float TDLGlassOffsetfromGlass;
            /// <summary>Grille needs to already be generated for the reference.</summary>
            public float TDLGlassOffsetfromCLGrille;
        }


        public struct RadiusBox
        {
            public Point StartPoint;
            public Point EndPoint;
        }

        /// <summary>
        /// Equal_Daylights is member 0, so a default JoineryInfo divides by equal daylights until
        /// something sets this field.
        /// </summary>
        public enum DivisionType : int
        {
            Equal_Daylights,
            Equal_CenterLines
        }

        /// <summary>
        /// Settings for one grille layer. JoineryInfo holds three of these (exterior, interior,
        /// internal), each with a general coping offset and offsets per side, sill and head.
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
        /// Daylight_Opening is member 0 and is therefore the default start point.
        /// </summary>
        public enum DivisionStartPointEnum : int
        {
            Daylight_Opening ,
            Glass
        }
        /// <summary>
        /// Surround offsets from the daylight opening and widths for sill, side and head;
        /// HasSurround gates them.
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
        /// The bundle that GetJoineryType returns. It is created with default, so any field not set
        /// there is false, zero or its enum's first member.
        /// </summary>
        public struct JoineryInfo
        {
            public float EyebrowMultiplier;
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
            // properties of those glasses that are below the geometric center line of a grille.
            // These settings especially relate to the extension of the lower edges of vertical bars
            // to an assumed main H division point to allow for a "tee"  construction... it is based on the DLO of the grille
            public float LowerRectangleMinimumDLOLegHeight; // specifies the minimum distance from the bottom to utilize the straight leg reveal

            /// <summary>
            /// Filled by SetSpringlineBarSettings; stays 0 for half-round glass when reached
            /// through GetJoineryType.
            /// </summary>
            public float SpringlineBarOffset;

            public DivisionType DivisionType;
            public DivisionStartPointEnum DivisionStartPoint;

            /// <summary>
            /// GetJoineryType sets this to true in every case.
            /// </summary>
            public bool CustomSpecifyValid;
            public CustomSpecifyDirections CustomSpecifyDirectionApplicable;

            public float LightSpeedHeightOffset;
            public float LightSpeedWidthOffset;

            public WideHighReference WideHighReference;

            /// <summary>
            /// Separate from the SurroundSettings inside each baseGrilleStructure; GetJoineryType
            /// fills only this top-level copy.
            /// </summary>
            public SurroundSettings SurroundSettings;



            /// <summary>
            /// GetJoineryType also sets this to true in every case.
            /// </summary>
            public bool LowerRectangleYes_NoValid;
            public bool PhantomSpringlineBarValid;
            public bool UnlockLowerPattern;

            public bool Door;
            public bool ReorderGlass;

            //Gothic values
            public float GothicRadius;
            /// <summary>
            /// GothicRadius is the only Gothic value GetJoineryType fills; the rest stay zero or
            /// false.
            /// </summary>
            public float GothicYStart;
            public float GothicYOffset;
            public bool GothicNoCross;
            public float GothicHeadOffset;
            public float GothicStemThickness;
            public float GothicStartstep;
            public float GothicEndStep;
            public float GothicStepDistance;
            public float GothicStepIncrement;

            public bool CornerGothicValid;
            public float CornerGothicOffset;

            public bool TESTINGCustomSpecify;

            public bool VertToSpringline;
            public BringThroughOptions BringThroughOption;
            public bool MatchTopEdgeDLO;
            public float MatchDLOOffset;

            public RoundEnum CustomSpecifyRounding;
            public bool RoundBarXLocationsfromGlass;
            public bool RoundBarYLocationsfromGlass;
            public float RoundBarLocationsTolerance;

            public float MinDistanceToRadius;
            public bool RectangleAppliedAsSunburst;
            public float GothicDivisionRatio;

            public TDLSettingsStructure TDLSettings;
        }




        /// <summary>
        /// Builds the joinery bundle for oGlass. It also edits question labels and locks on all
        /// glasses in this pattern as a side effect, so calling it changes shared UI state.
        /// </summary>
        private JoineryInfo GetJoineryType(Glass oGlass)
        {
            float BarThick = 0;
            var WT = window.WindowType;

            if ((window.Dimensions["Frame Radius Point Offset"] != null))
            {
                var tD = window.Dimensions["Frame Radius Point Offset"].Value;
            }

            BarThick = Grilleapp.BarThickness;

            // Everything starts zeroed; only the assignments below move fields away from their
            // defaults.
            JoineryInfo oInfo = default(JoineryInfo);
            oInfo.LowerRectangleYes_NoValid = true;
            oInfo.CustomSpecifyValid = true;

            if (window.WindowType == WindowTypes.Gothic)
            {
                // Half the window width less 3; for example, a width of 36 gives a radius of 15.
                oInfo.GothicRadius = window.Width / 2f - 3;
            }

            // When GAI equals 5, a surround is switched on, using 0.34375 for all three offsets
            // and all three widths.
            if (base.Grilleapp.GAI == 5)
            {
                oInfo.SurroundSettings.HasSurround = true;
                oInfo.SurroundSettings.SurroundHeadOffsetfromDLO = (float)0.34375;
                // Each of the other five values copies the head offset, so changing that one
                // constant moves all six together.
                oInfo.SurroundSettings.SurroundSideOffsetfromDLO = oInfo.SurroundSettings.SurroundHeadOffsetfromDLO;
                oInfo.SurroundSettings.SurroundSillOffsetfromDLO = oInfo.SurroundSettings.SurroundHeadOffsetfromDLO;
                oInfo.SurroundSettings.SurroundHeadWidth = oInfo.SurroundSettings.SurroundHeadOffsetfromDLO;
                oInfo.SurroundSettings.SurroundSideWidth = oInfo.SurroundSettings.SurroundHeadOffsetfromDLO;
                oInfo.SurroundSettings.SurroundSillWidth = oInfo.SurroundSettings.SurroundHeadOffsetfromDLO;
            }

            // Loops over every glass in the class's list, not just oGlass.
            foreach (Glass oGC in this.glass)
            {
                // Sets the same display names on each call, so running it again changes nothing.
                oGC.Questions["Grille Division Type"].Answers["Typical"].DisplayName = "Standard Default Division";
                oGC.Questions["Grille Division Type"].Answers["Custom"].DisplayName = "Specify Division";
                oGC.Questions["Grille Division Type"].Answers["Custom Specify"].DisplayName = "Specify Division & Bar Placement";

                string debugText = "Debug Only: ";

                Question oq = oGC.Questions["Number of Lites"];
                // The null check skips glasses that lack this question; any question found is
                // locked, with its common lock set to Local.
                if (oq != null)
                {
                    // The Contains check adds the prefix only once, so repeated calls give "Debug
                    // Only: Number of Lites" rather than a doubled prefix.
                    if (!oq.DisplayName.Contains(debugText))
                        oq.DisplayName = debugText + oq.DisplayName;
                    oq.Locked = true;
                    oq.CommonLocked = CommonLock.Local;
                }

                oq = oGC.Questions["Number of Rectangle Lites"];
                if (oq != null)
                {
                    if (!oq.DisplayName.Contains(debugText))
                        oq.DisplayName = debugText + oq.DisplayName;
                    oq.Locked = true;
                    oq.CommonLocked = CommonLock.Local;
                }

                oq = oGC.Questions["Number of Radius Lites"];
                if (oq != null)
                {
                    if (!oq.DisplayName.Contains(debugText))
                        oq.DisplayName = debugText + oq.DisplayName;
                    oq.Locked = true;
                    oq.CommonLocked = CommonLock.Local;
                }

                oq = oGC.Questions["Number of Spider Lites"];
                if (oq != null)
                {
                    if (!oq.DisplayName.Contains(debugText))
                        oq.DisplayName = debugText + oq.DisplayName;
                    oq.Locked = true;
                    oq.CommonLocked = CommonLock.Local;
                }
            }

            // Runs last and takes oInfo by ref, so the springline offset and leg height are in the
            // returned value.
            SetSpringlineBarSettings(ref oInfo, oGlass, window);
            return oInfo;
        }



        /// <summary>
        /// Returns the library function's result, converted to bool, for this pattern and the index
        /// of oGlass in the glass list; returns false when there is no library object.
        /// </summary>
        private bool SetGothicStandards(Glass oGlass, ref int NumWide, ref int NumHigh)
        {
            if (!Information.IsNothing(LibraryObject))
            {
                return Conversions.ToBoolean(LibraryObject.RunFunction("GetGrillePatternStandardNum", this, glass.IndexOf(oGlass)));
            }
            else
                return default;
        }

        private void ValidateGAIandGlass()
        {
            // THIS ROUTINE INTENTIONALLY LEFT BLANK
        }

        /// <summary>
        /// Sets two fixed answers on the given glass: Lower Rectangle Pattern becomes Yes and
        /// Number Wide becomes 3.
        /// </summary>
        void SetCompanyDefaults(Glass oGlass)
        {
            oGlass.Questions["Lower Rectangle Pattern"].CurrentAnswer = oGlass.Questions["Lower Rectangle Pattern"].Answers["Yes"];

            oGlass.Questions["Number Wide"].CurrentAnswer = oGlass.Questions["Number Wide"].Answers["3"];

            return;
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
        /// Branches on the glass shape, not on the window type. The window parameter hides the
        /// class field of the same name, so the bar thickness comes from the window that is passed
        /// in.
        /// </summary>
        private void SetSpringlineBarSettings(ref JoineryInfo TempJI, Glass oGlass, AWindow window)
        {
            var WT = oGlass.GlassShape;
            // For any shape other than half round, the offset is minus half the bar thickness; a
            // 0.75 bar gives -0.375.
            if (WT != WindowTypes.HalfRound)
            {
                // not applicable for half round arches... we will use the default values which are from the div pattern and divide in the middle of the bar
                TempJI.SpringlineBarOffset = -(window.Grilleapp.BarThickness / 2);
            }

            // Set for every shape, outside the branch.
            TempJI.LowerRectangleMinimumDLOLegHeight = 6;
        }
    }
}
