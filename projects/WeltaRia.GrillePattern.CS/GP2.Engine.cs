// Written from its callers. The engine members that GP2's pieces call and that no
// piece of GP2 holds: its joinery field (JoineryI), GetPatternJoineryType (the pattern's own
// GetJoineryType), the division area (GetDOWidth, GetDOHeight), the glass check and reorder
// (ValidGlass, ReorderGlass over OrigWindowGlassList, as BasePatternLibrary has them); the
// bar, surround and segment builders hand on to the shared VB classes (GetGrilleBarRoutines,
// DrawSurroundRoutines, GrillePatternHelperFunctions, SharedLibrary.DrawingHelpers), converting
// GP2's own JoineryInfo, baseGrilleStructure, CompSegment and CompSettings to WeltaRia.GrillePattern's where their
// fields match, as GP10.Engine.cs does.
using System.Collections.Generic;
using Base = WeltaRia.GrillePattern.BasePatternLibrary;
using Routines = WeltaRia.GrillePattern.GetGrilleBarRoutines;
using Surround = WeltaRia.GrillePattern.DrawSurroundRoutines;
using Helpers = WeltaRia.GrillePattern.GrillePatternHelperFunctions;

namespace WeltaRia.GrillePattern
{
    public partial class GP2
    {
        /// <summary>The joinery of the glass being laid out (GetJoineryType's answer for it).</summary>
        private JoineryInfo JoineryI;

        /// <summary>The window's glass in its own order, kept while JoineryI.ReorderGlass has the panes reordered.</summary>
        private List<Glass> OrigWindowGlassList;

        /// <summary>The pattern's joinery for a glass: the pattern's own GetJoineryType rules (GP2's).</summary>
        private JoineryInfo GetPatternJoineryType(Glass oGlass)
        {
            return GetJoineryType(oGlass);
        }

        /// <summary>
        /// The members of the glass's division area: its glass when the joinery divides from the glass,
        /// else its daylight opening, drawn in by the light-speed offsets (GP2.2's SetVisibility takes
        /// the same segments and offsets).
        /// </summary>
        private static CompSegment[] GetDivisionArea(Glass SourceGlass, JoineryInfo JoineryI)
        {
            SegmentList segments = JoineryI.DivisionStartPoint == DivisionStartPointEnum.Based_From_Glass ? SourceGlass.GlassSegments : SourceGlass.DOSegments;
            if (segments == null)
            {
                return null;
            }
            CompSegment[] compSegments = GetCompSegments(segments, SourceGlass.GlassShape, SourceGlass.GlassFacing);
            CompSettings settings = new CompSettings();
            settings.HeadO = -JoineryI.LightSpeed_HeadOffset;
            settings.SideO = -JoineryI.LightSpeedWidthOffset;
            settings.SillO = -JoineryI.LightSpeed_SillOffset;
            return CalcCompLengths(ref compSegments, ref settings);
        }

        /// <summary>Gets the start and the width of the division area of the glass (the first member's overall box, as WeltaRia.GrillePattern's GetDOWidth).</summary>
        private void GetDOWidth(Glass SourceGlass, AWindow owindow, ref float DivStartX, ref float DivWidth, ref JoineryInfo JoineryI)
        {
            CompSegment[] lengths = GetDivisionArea(SourceGlass, JoineryI);
            DivStartX = lengths != null && lengths.Length > 0 ? lengths[0].OAStartX : 0f;
            DivWidth = lengths != null && lengths.Length > 0 ? lengths[0].OAWidth : 0f;
        }

        /// <summary>Gets the start and the height of the division area of the glass.</summary>
        private void GetDOHeight(Glass SourceGlass, AWindow owindow, ref float DivStartY, ref float DivHeight, ref JoineryInfo JoineryI)
        {
            CompSegment[] lengths = GetDivisionArea(SourceGlass, JoineryI);
            DivStartY = lengths != null && lengths.Length > 0 ? lengths[0].OAStartY : 0f;
            DivHeight = lengths != null && lengths.Length > 0 ? lengths[0].OAHeight : 0f;
        }

        /// <summary>A glass is valid unless its daylight width or height is negative or infinite (WeltaRia.GrillePattern's ValidGlass).</summary>
        private static bool ValidGlass(Glass oGlass)
        {
            if (oGlass == null)
            {
                return false;
            }
            return !(oGlass.DOWidth < 0 || float.IsInfinity(oGlass.DOWidth) || oGlass.DOHeight < 0 || float.IsInfinity(oGlass.DOHeight));
        }

        /// <summary>
        /// The pattern's and the window's glass in their laid-out order: two lites swapped, any other
        /// count as it is; reset puts back the order kept in OrigWindowGlassList (WeltaRia.GrillePattern's ReorderGlass).
        /// </summary>
        private void ReorderGlass(bool ResetToOriginal)
        {
            List<Glass> order;
            if (ResetToOriginal)
            {
                order = OrigWindowGlassList;
            }
            else if (glass.Count == 2)
            {
                order = new List<Glass> { glass[1], glass[0] };
            }
            else
            {
                order = glass;
            }
            if (order != null)
            {
                glass = order;
                window.glass = order;
            }
        }

        /// <summary>WeltaRia.GrillePattern's start point for GP2's: only the glass is measured from the glass segments (WeltaRia.GrillePattern's rule).</summary>
        private static Base.DivisionStartPointEnum StartPoint218(DivisionStartPointEnum startPoint)
        {
            return startPoint == DivisionStartPointEnum.Based_From_Glass ? Base.DivisionStartPointEnum.Glass : Base.DivisionStartPointEnum.Daylight_Opening;
        }

        /// <summary>WeltaRia.GrillePattern's grille structure with GP2's values; a check rail is the joinery's (GP2 keeps one for the unit).</summary>
        private static Base.BaseGrilleStructure Structure218(baseGrilleStructure grilles, bool hasCheckrail)
        {
            Base.BaseGrilleStructure result = new Base.BaseGrilleStructure();
            result.DrawGrilleBars = grilles.DrawGrilleBars;
            result.BarThickness = grilles.BarThickness;
            result.HasCheckRail = hasCheckrail;
            result.CheckRailBarThickness = grilles.CheckRailBarThickness;
            result.DrawToCutLength = grilles.DrawToCutLength;
            result.CopingOffset = grilles.CopingOffset;
            result.CopingOffsetSide = grilles.CopingOffsetSide;
            result.CopingOffsetSill = grilles.CopingOffsetSill;
            result.CopingOffsetHead = grilles.CopingOffsetHead;
            result.CopingStartPoint = StartPoint218(grilles.CopingStartPoint);
            result.Glass = grilles.Glass;
            result.GBList = grilles.GBList;
            result.SurroundSettings.HasSurround = grilles.SurroundSettings.HasSurround;
            result.SurroundSettings.SurroundSillOffsetfromDLO = grilles.SurroundSettings.SurroundSillOffsetfromDLO;
            result.SurroundSettings.SurroundSideOffsetfromDLO = grilles.SurroundSettings.SurroundSideOffsetfromDLO;
            result.SurroundSettings.SurroundHeadOffsetfromDLO = grilles.SurroundSettings.SurroundHeadOffsetfromDLO;
            result.SurroundSettings.SurroundSillWidth = grilles.SurroundSettings.SurroundSillWidth;
            result.SurroundSettings.SurroundSideWidth = grilles.SurroundSettings.SurroundSideWidth;
            result.SurroundSettings.SurroundHeadWidth = grilles.SurroundSettings.SurroundHeadWidth;
            return result;
        }

        /// <summary>WeltaRia.GrillePattern's joinery with GP2's exterior, interior and internal grilles, which are what its bar builders read.</summary>
        private static Base.JoineryInfo Joinery218(JoineryInfo joinery)
        {
            Base.JoineryInfo result = new Base.JoineryInfo();
            result.ExteriorGrilles = Structure218(joinery.ExteriorGrilles, joinery.HasCheckrail);
            result.InteriorGrilles = Structure218(joinery.InteriorGrilles, joinery.HasCheckrail);
            result.InternalGrilles = Structure218(joinery.InternalGrilles, joinery.HasCheckrail);
            return result;
        }

        private static CompSegment[] FromComp218(Surround.CompSegment[] segments)
        {
            if (segments == null)
            {
                return null;
            }
            CompSegment[] result = new CompSegment[segments.Length];
            for (int index = 0; index < segments.Length; index++)
            {
                Surround.CompSegment s = segments[index];
                result[index] = new CompSegment
                {
                    SegList = s.SegList, Seg = s.Seg, Orientation = (CSOrientation)(int)s.Orientation, LineSeg = s.LineSeg, RadSeg = s.RadSeg,
                    JoineryStartAngle = s.JoineryStartAngle, JoineryEndAngle = s.JoineryEndAngle, StartCutAngle = s.StartCutAngle, EndCutAngle = s.EndCutAngle,
                    StartPoint = s.StartPoint, EndPoint = s.EndPoint, CompLength = s.CompLength, OSRadius = s.OSRadius, ISRadius = s.ISRadius,
                    RadiusStartAngle = s.RadiusStartAngle, RadiusEndAngle = s.RadiusEndAngle, RadiusSweepAngle = s.RadiusSweepAngle,
                    OAWidth = s.OAWidth, OAHeight = s.OAHeight, OAStartX = s.OAStartX, OAStartY = s.OAStartY,
                    RadiusBox = new RadiusBox { StartPoint = s.RadiusBox.StartPoint, EndPoint = s.RadiusBox.EndPoint }
                };
            }
            return result;
        }

        private static Surround.CompSegment[] ToComp218(CompSegment[] segments)
        {
            if (segments == null)
            {
                return null;
            }
            Surround.CompSegment[] result = new Surround.CompSegment[segments.Length];
            for (int index = 0; index < segments.Length; index++)
            {
                CompSegment s = segments[index];
                result[index] = new Surround.CompSegment
                {
                    SegList = s.SegList, Seg = s.Seg, Orientation = (Surround.Orientation)(int)s.Orientation, LineSeg = s.LineSeg, RadSeg = s.RadSeg,
                    JoineryStartAngle = s.JoineryStartAngle, JoineryEndAngle = s.JoineryEndAngle, StartCutAngle = s.StartCutAngle, EndCutAngle = s.EndCutAngle,
                    StartPoint = s.StartPoint, EndPoint = s.EndPoint, CompLength = s.CompLength, OSRadius = s.OSRadius, ISRadius = s.ISRadius,
                    RadiusStartAngle = s.RadiusStartAngle, RadiusEndAngle = s.RadiusEndAngle, RadiusSweepAngle = s.RadiusSweepAngle,
                    OAWidth = s.OAWidth, OAHeight = s.OAHeight, OAStartX = s.OAStartX, OAStartY = s.OAStartY,
                    RadiusBox = new Surround.RadiusBox { StartPoint = s.RadiusBox.StartPoint, EndPoint = s.RadiusBox.EndPoint }
                };
            }
            return result;
        }

        /// <summary>The members of a loop of segments, labelled by orientation (WeltaRia.GrillePattern's GetCompSegments).</summary>
        private static CompSegment[] GetCompSegments(SegmentList segments, WindowTypes shape, FacingTypes facing)
        {
            return FromComp218(Surround.GetCompSegments(segments, shape, facing));
        }

        /// <summary>The members moved in by the settings' offsets and thicknesses (WeltaRia.GrillePattern's CalcCompLengths).</summary>
        private static CompSegment[] CalcCompLengths(ref CompSegment[] segments, ref CompSettings settings)
        {
            Surround.CompSettings cs = new Surround.CompSettings
            {
                SillO = settings.SillO, SideO = settings.SideO, LeftSideO = settings.LeftSideO, RightSideO = settings.RightSideO, HeadO = settings.HeadO,
                SillT = settings.SillT, SideT = settings.SideT, LeftSideT = settings.LeftSideT, RightSideT = settings.RightSideT, HeadT = settings.HeadT,
                RectSill = (Surround.ConstructionType)(int)settings.RectSill, RectHead = (Surround.ConstructionType)(int)settings.RectHead,
                PolyPointHead = (Surround.ConstructionType)(int)settings.PolyPointHead, PolyPointSill = (Surround.ConstructionType)(int)settings.PolyPointSill,
                PolyTrapSSide = (Surround.ConstructionType)(int)settings.PolyTrapSSide, PolyTrapTSide = (Surround.ConstructionType)(int)settings.PolyTrapTSide,
                PolyClipHead = (Surround.ConstructionType)(int)settings.PolyClipHead, PolyParaSill = (Surround.ConstructionType)(int)settings.PolyParaSill,
                PolyParaHead = (Surround.ConstructionType)(int)settings.PolyParaHead, RadSill = (Surround.ConstructionType)(int)settings.RadSill,
                RadEyeSill = (Surround.ConstructionType)(int)settings.RadEyeSill, RadQEyeTSide = (Surround.ConstructionType)(int)settings.RadQEyeTSide,
                RadExtEyeSide = (Surround.ConstructionType)(int)settings.RadExtEyeSide, RadGothicHead = (Surround.ConstructionType)(int)settings.RadGothicHead
            };
            return FromComp218(Surround.CalcCompLengths(ToComp218(segments), cs));
        }

        /// <summary>A surround of the glass's daylight opening or glass (WeltaRia.GrillePattern's DrawSurround).</summary>
        private static GrilleBarList DrawSurround(Glass oGlass, float sillOffset, float sideOffset, float headOffset, float sillWidth, float sideWidth, float headWidth, ref SegmentList isSurround, DivisionStartPointEnum startPoint)
        {
            return Surround.DrawSurround(oGlass, sillOffset, sideOffset, headOffset, sillWidth, sideWidth, headWidth, ref isSurround, StartPoint218(startPoint));
        }

        private static void GetOAValues(SegmentList segments, ref float startX, ref float startY, ref float width, ref float height)
        {
            Surround.GetOAValues(segments, ref startX, ref startY, ref width, ref height);
        }

        private static void GetLineRadiusConnectionPoints(LineSegment line, RadiusSegment radius, ref Point point1, ref Point point2)
        {
            Surround.GetLineRadiusConnectionPoints(line, radius, ref point1, ref point2);
        }

        private static double GetAngle(LineSegment line)
        {
            return SharedLibrary.DrawingHelpers.GetAngle(line);
        }

        private static double GetAngle(GrilleBar bar)
        {
            return SharedLibrary.DrawingHelpers.GetAngle(bar);
        }

        private static double GetAngle(double startX, double startY, double endX, double endY)
        {
            return SharedLibrary.DrawingHelpers.GetAngle(startX, startY, endX, endY);
        }

        /// <summary>Whether any of the exterior, interior or internal grilles has a surround (WeltaRia.GrillePattern's UnitHasSurround).</summary>
        private static bool UnitHasSurround(ref JoineryInfo joinery)
        {
            return Helpers.UnitHasSurround(Joinery218(joinery));
        }

        /// <summary>The structure's bars drawn to cut length (WeltaRia.GrillePattern's GetCutLengthGlass fills its GBList).</summary>
        private static void GetCutLengthGlass(Glass oGlass, ref baseGrilleStructure grilles)
        {
            Base.BaseGrilleStructure structure = Structure218(grilles, false);
            Helpers.GetCutLengthGlass(oGlass, ref structure);
            grilles.GBList = structure.GBList;
        }

        private static void AddPatternLimitation(Glass oGlass, string text)
        {
            Helpers.AddPatternLimitation(oGlass, text);
        }

        private static void ValidateCurrentAnswer(Question oQ)
        {
            Helpers.ValidateCurrentAnswer(oQ);
        }

        private static void ValidateCurrentAnswers(Glass oGlass)
        {
            Helpers.ValidateCurrentAnswers(oGlass);
        }

        private static void RemoveInvalidGrilleBars(ref GrilleBarList bars)
        {
            Helpers.RemoveInvalidGrilleBars(ref bars);
        }

        // The bar builders: WeltaRia.GrillePattern's, cut to the pane, its surround glass and its spacer glass by GP2's joinery.
        private static GrilleBar GetLineGrilleBar(float x, float y, float angle, float thickness, Glass oGlass, Glass surroundGlass, Glass spacerGlass, ref JoineryInfo joinery)
        {
            return Routines.GetLineGrilleBar(x, y, angle, thickness, oGlass, surroundGlass, spacerGlass, Joinery218(joinery));
        }

        private static GrilleBar GetLineGrilleBar(float x, float y, float angle, float thickness, bool startTouch, object touch, Glass oGlass, Glass surroundGlass, Glass spacerGlass, ref JoineryInfo joinery)
        {
            return Routines.GetLineGrilleBar(x, y, angle, thickness, startTouch, touch, oGlass, surroundGlass, spacerGlass, Joinery218(joinery));
        }

        private static GrilleBar GetLineGrilleBar(float x, float y, float angle, float thickness, object startTouch, object endTouch, Glass oGlass, Glass surroundGlass, Glass spacerGlass, ref JoineryInfo joinery)
        {
            return Routines.GetLineGrilleBar(x, y, angle, thickness, startTouch, endTouch, oGlass, surroundGlass, spacerGlass, Joinery218(joinery));
        }

        private static GrilleBar GetGenericLineGrilleBar(float startX, float startY, float endX, float endY, float thickness, Glass oGlass, Glass surroundGlass, Glass spacerGlass, ref JoineryInfo joinery)
        {
            return Routines.GetGenericLineGrilleBar(startX, startY, endX, endY, thickness, oGlass, surroundGlass, spacerGlass, Joinery218(joinery));
        }

        private static GrilleBar GetRadiusGrilleBar(float centerX, float centerY, float radius, float angle, float thickness, Glass oGlass, Glass surroundGlass, Glass spacerGlass, ref JoineryInfo joinery)
        {
            return Routines.GetRadiusGrilleBar(centerX, centerY, radius, angle, thickness, oGlass, surroundGlass, spacerGlass, Joinery218(joinery));
        }

        private static GrilleBar GetRadiusGrilleBar(float centerX, float centerY, float radius, float angle, float thickness, bool startTouch, object touch, Glass oGlass, Glass surroundGlass, Glass spacerGlass, ref JoineryInfo joinery)
        {
            return Routines.GetRadiusGrilleBar(centerX, centerY, radius, angle, thickness, startTouch, touch, oGlass, surroundGlass, spacerGlass, Joinery218(joinery));
        }

        private static GrilleBar GetRadiusGrilleBar(float centerX, float centerY, float radius, float angle, float thickness, object startTouch, object endTouch, Glass oGlass, Glass surroundGlass, Glass spacerGlass, ref JoineryInfo joinery)
        {
            return Routines.GetRadiusGrilleBar(centerX, centerY, radius, angle, thickness, startTouch, endTouch, oGlass, surroundGlass, spacerGlass, Joinery218(joinery));
        }

        private static GrilleBar GetFullCircleGrilleBar(float centerX, float centerY, float radius, float thickness, Glass oGlass, Glass surroundGlass, Glass spacerGlass, ref JoineryInfo joinery)
        {
            return Routines.GetFullCircleGrilleBar(centerX, centerY, radius, thickness, oGlass, surroundGlass, spacerGlass, Joinery218(joinery));
        }

        private static GrilleBarList GetGothicGrilleBar(float pointX, float pointY, float centerX, float centerY, float thickness, Glass.Direction direction, Glass.Gothic type, Glass oGlass, Glass surroundGlass, Glass spacerGlass, ref JoineryInfo joinery)
        {
            return Routines.GetGothicGrilleBar(pointX, pointY, centerX, centerY, thickness, direction, type, oGlass, surroundGlass, spacerGlass, Joinery218(joinery));
        }

        private static GrilleBarList GetGothicGrilleBar(float pointX, float pointY, float centerX, float centerY, float thickness, Glass.Direction direction, Glass.Gothic type, LineSegment springLine, Glass oGlass, Glass surroundGlass, Glass spacerGlass, ref JoineryInfo joinery)
        {
            return Routines.GetGothicGrilleBar(pointX, pointY, centerX, centerY, thickness, direction, type, springLine, oGlass, surroundGlass, spacerGlass, Joinery218(joinery));
        }
    }
}
