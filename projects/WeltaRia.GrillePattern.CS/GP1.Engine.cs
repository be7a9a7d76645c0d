// Written from its callers. GP1 is the customer part of a rectangle pattern
// (GP1301 is the same pattern's Visual Basic form, on RectangleBasePattern): its
// pieces call the rectangle engine's structures and members, which no piece of GP1 holds. Its
// structures (the joinery and the enums it names) are GP1's own, with the names and numbers of
// RectangleBasePattern's and WeltaRia.GrillePattern's; the pattern library's helpers hand on to PatternLibrary; the division
// area, the glass description and the specify values hand on to RectangleBasePattern,
// over GP1's window, grille application and glass (the engine reads its own joinery there, as
// for its VB patterns; GP1's light-speed offsets are handed to the division area).
// PopulateBarThicknesses (private in RectangleBasePattern) and GetDefaultLitePattern_Typical1 (private in
// GP1301) are written over GP1's structures as those files have them.
// GetJoineryTypeForPattern gives the engine the pattern's joinery, as GP12 does.
using System;
using Microsoft.VisualBasic;
using Microsoft.VisualBasic.CompilerServices;

namespace WeltaRia.GrillePattern
{
    public partial class GP1
    {
        public enum DivisionType
        {
            Equal_Daylights = 0,
            Equal_CenterLines = 1
        }

        public enum WideHighReference
        {
            Daylight_Opening = 0,
            Number_Of_Bars = 1
        }

        public enum PatternTypes
        {
            Rectangle = 0,
            Diamond = 1,
            Cross = 2,
            PrairieSDH = 3,
            PerimeterSDH = 4
        }

        public enum CheckRailSetups
        {
            Vertical = 0,
            Horizontal = 1,
            VerticalAndHorizontal = 2,
            SelectperBar = 3
        }

        public enum OctagonDivisionType
        {
            FollowDivisionType = 0,
            ThreeDivsionToCorners = 1,
            DivisionFromCorners = 2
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

        /// <summary>The pattern's joinery: the members of RectangleBasePattern's JoineryInfoRectangle that GP1 sets or reads.</summary>
        public struct JoineryInfo
        {
            public DivisionType DivisionType;
            public WideHighReference WideHighReference;
            public PatternTypes PatternType;
            public bool CustomSpecifyValid;
            public bool AlwaysUseCustomSpecify;
            public bool CustomSpecifyAllowZeroDLO;
            public float MinDLODistance;
            public float MaxDLODistance;
            public OctagonDivisionType OctagonDivision;
            public float OctagonOffsetFromCorner;
            public SurroundSettings SurroundSettings;
            public float LightSpeedHeightOffset;
            public float LightSpeedWidthOffset;
            public CheckRailSetups CheckrailSetup;
            public float CheckrailThickness;
            public bool HasCheckrail;
            public float PrairieSize_Horz;
            public float PrairieSize_Vert;
        }

        /// <summary>The pattern's joinery, as GetJoineryTypeForPattern last set it.</summary>
        private JoineryInfo JoineryI;

        /// <summary>Set while ValidateSpecifyOptions runs again after restoring a spacing below the minimum daylight.</summary>
        private bool RecallValidateSpecifyOptions;

        /// <summary>The pattern's joinery for a glass: the pattern's own GetJoineryType rules (GP1's).</summary>
        public JoineryInfo GetJoineryTypeForPattern(Glass oGlass)
        {
            JoineryI = new JoineryInfo();
            GetJoineryType(ref JoineryI, oGlass);
            return JoineryI;
        }

        /// <summary>RectangleBasePattern's rectangle engine over this pattern's window, grille application, glass and data.</summary>
        private sealed class RectangleEngine : RectangleBasePattern
        {
            public RectangleEngine(GP1 pattern)
            {
                window = pattern.window;
                Grilleapp = pattern.Grilleapp;
                glass = pattern.glass;
                DataAccess = pattern.DataAccess;
            }

            /// <summary>The engine's joinery of this pattern's: the light-speed offsets its division area reads.</summary>
            public JoineryInfoRectangle Joinery(GP1.JoineryInfo source)
            {
                JoineryInfoRectangle target = (JoineryInfoRectangle)GetJoineryTypeClassForPattern();
                target.LightSpeedHeightOffset = source.LightSpeedHeightOffset;
                target.LightSpeedWidthOffset = source.LightSpeedWidthOffset;
                return target;
            }
        }

        /// <summary>Gets the start and the width of the division area of the glass (RectangleBasePattern's).</summary>
        private void GetDOWidth(Glass SourceGlass, AWindow owindow, ref float DivStartX, ref float DivWidth, ref JoineryInfo JoineryI)
        {
            RectangleEngine engine = new RectangleEngine(this);
            engine.GetDOWidth(SourceGlass, owindow, ref DivStartX, ref DivWidth, engine.Joinery(JoineryI));
        }

        /// <summary>Gets the start and the height of the division area of the glass (RectangleBasePattern's).</summary>
        private void GetDOHeight(Glass SourceGlass, AWindow owindow, ref float DivStartY, ref float DivHeight, ref JoineryInfo JoineryI)
        {
            RectangleEngine engine = new RectangleEngine(this);
            engine.GetDOHeight(SourceGlass, owindow, ref DivStartY, ref DivHeight, engine.Joinery(JoineryI));
        }

        /// <summary>Where the glass stands among the window's (Lower, Upper, Left, Right...), empty when all daylight openings are the same (RectangleBasePattern's).</summary>
        private string GetGlassDescription(Glass oGlass, System.Collections.Generic.List<Glass> FullGlassList, AWindow oWindow, ref JoineryInfo Joinery)
        {
            RectangleEngine engine = new RectangleEngine(this);
            GlassList glassList = new GlassList();
            foreach (Glass item in FullGlassList)
                glassList.Add(item);
            BasePatternLibrary.JoineryInfo engineJoinery = engine.Joinery(Joinery);
            return engine.GetGlassDescription(oGlass, glassList, oWindow, ref engineJoinery);
        }

        /// <summary>Sets the glass's specify questions from its bars and divisions (RectangleBasePattern's).</summary>
        private void SetSpecifyValues(Glass oGlass)
        {
            new RectangleEngine(this).SetSpecifyValues(oGlass);
        }

        /// <summary>Gives the question its first acceptable visible answer first, then its back-end name (PatternLibrary).</summary>
        private string GetQuestionCurrentBackEndValue(Question oQ, bool bCheckVisiblity, ref string strStringValue)
        {
            return PatternLibrary.GetQuestionCurrentBackEndValue(oQ, bCheckVisiblity, ref strStringValue);
        }

        /// <summary>The back-end name of a window question's answer (PatternLibrary).</summary>
        private string GetQuestionCurrentBackEndValue(AWindow oW, string strQG, string strQ, bool bCheckVisiblity, ref string strStringValue)
        {
            return PatternLibrary.GetQuestionCurrentBackEndValue(oW, strQG, strQ, bCheckVisiblity, ref strStringValue);
        }

        /// <summary>Library 200's custom condition of the window (PatternLibrary).</summary>
        private bool CallCustomConditionLibrary(string FunctionName, AWindow oWindow)
        {
            return PatternLibrary.CallCustomConditionLibrary(FunctionName, (Window)oWindow);
        }

        /// <summary>The number rounded to the nearest multiple of the tolerance (PatternLibrary).</summary>
        private float RoundNearest(float Number, float RoundTolerance)
        {
            return PatternLibrary.RoundNearest(Number, RoundTolerance);
        }

        /// <summary>
        /// The thickness of each bar of an orientation, CountToPopulate + 1 of them: the default,
        /// or the checkrail's for a bar whose "Applied" question answers Yes (checkrail set per
        /// bar), else for the bar the "Checkrail Bar Number" names when the "Checkrail
        /// Orientation" is this one. TotalBarThickness is their sum (RectangleBasePattern's).
        /// </summary>
        private float[] PopulateBarThicknesses(Glass oglass, ref JoineryInfo CurrentJoinery, string Orientation, int CountToPopulate, float defaultBarThickness, ref float TotalBarThickness)
        {
            if (CountToPopulate < 0)
                CountToPopulate = 0;
            float[] aBarThickness = new float[CountToPopulate + 1];
            for (int i = 0; i < aBarThickness.Length; i++)
                aBarThickness[i] = defaultBarThickness;

            if (CurrentJoinery.HasCheckrail && CurrentJoinery.CheckrailThickness > 0)
            {
                Question oQuestion;
                if (CurrentJoinery.CheckrailSetup == CheckRailSetups.SelectperBar)
                {
                    for (int i = 0; i < aBarThickness.Length; i++)
                    {
                        oQuestion = oglass.Questions[Orientation + " Applied " + (i + 1)];
                        if (oQuestion != null && oQuestion.CurrentAnswer.BackendName == "Yes")
                            aBarThickness[i] = CurrentJoinery.CheckrailThickness;
                    }
                }
                else
                {
                    oQuestion = oglass.Questions["Checkrail Orientation"];
                    if (oQuestion != null && oQuestion.CurrentAnswerBackendName == Orientation)
                    {
                        oQuestion = oglass.Questions["Checkrail Bar Number"];
                        for (int i = 0; i < aBarThickness.Length; i++)
                        {
                            if (oQuestion != null && oQuestion.CurrentFloatValue == i + 1)
                            {
                                aBarThickness[i] = CurrentJoinery.CheckrailThickness;
                                break;
                            }
                        }
                    }
                }
            }

            TotalBarThickness = 0;
            foreach (float thickness in aBarThickness)
                TotalBarThickness += thickness;
            return aBarThickness;
        }

        /// <summary>
        /// The "Typical 1" lite counts (GP1301): a colonial panel's counts from its name
        /// ("COLONIAL4W3H"), three by three on a circle, else one lite per 12 of daylight width and
        /// per 15 of daylight height (at least one each, and never one by one: the longer way gets two).
        /// </summary>
        private void GetDefaultLitePattern_Typical1(string Pattern, Glass SourceGlass, ref int iStdNumWide, ref int iStdNumHigh)
        {
            if (Pattern.Contains("COLONIAL"))
            {
                string[] strColonialDimensions = Strings.Split(Pattern, "COLONIAL");
                if (Information.UBound(strColonialDimensions) > 0)
                {
                    string[] second = Strings.Split(strColonialDimensions[1], "W");
                    if (Information.UBound(second) > 0)
                        second[1] = second[1].Replace("H", "");
                    if (Versioned.IsNumeric(second[0]))
                        iStdNumWide = (int)Math.Round(Conversions.ToSingle(second[0]));
                    if (Versioned.IsNumeric(second[1]))
                        iStdNumHigh = (int)Math.Round(Conversions.ToSingle(second[1]));
                }
            }
            else if (SourceGlass.GlassShape == WindowTypes.Circle)
            {
                iStdNumWide = 3;
                iStdNumHigh = 3;
            }
            else
            {
                float fltX = RoundNearest(SourceGlass.DOWidth, 0.0000125f) / 12f;
                float fltY = RoundNearest(SourceGlass.DOHeight, 0.0000125f) / 15f;
                iStdNumWide = (int)Math.Round(fltX);
                iStdNumHigh = (int)Math.Round(fltY);
                if (iStdNumWide == 0)
                    iStdNumWide = 1;
                if (iStdNumHigh == 0)
                    iStdNumHigh = 1;
                if (iStdNumWide == 1 && iStdNumHigh == 1)
                {
                    if (fltY > fltX)
                        iStdNumHigh = 2;
                    else
                        iStdNumWide = 2;
                }
            }
        }
    }
}
