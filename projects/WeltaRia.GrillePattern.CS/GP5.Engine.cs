// Written from its callers. The ladder engine members that GP5's pieces call and
// that no piece of GP5 holds. GP5 is the customer part of a ladder pattern: LadderBasePattern
// (built in WeltaRia.GrillePattern) holds these members over its JoineryInfoLadder class, so they
// are handed on to a LadderBasePattern over GP5's own window, grille application and glass, its
// joinery filled from GP5's JoineryInfo struct (the fields that match by name, their enums by
// number) and read back. LadderBasePattern keeps GetActualBarThicknessAndLocation and TotalBarWidths private, so
// those two are reached by name. Answer validation hands on to GrillePatternHelperFunctions.
// GetJoineryTypeForPattern gives the pattern's joinery, as GP12 does.
using System;
using System.Collections;
using System.Collections.Generic;
using System.Reflection;
using Engine = WeltaRia.GrillePattern.LadderBasePattern;
using EngineJoinery = WeltaRia.GrillePattern.LadderBasePattern.JoineryInfoLadder;

namespace WeltaRia.GrillePattern
{
    public partial class GP5
    {
        /// <summary>The pattern's joinery for the glass its hooks are working on (GP5 declares it).</summary>
        private JoineryInfo JoineryI;

        /// <summary>Set while ValidateSpecifyOptions calls itself again, as LadderBasePattern keeps it for its own.</summary>
        private bool RecallValidateSpecifyOptions = false;

        private LadderEngine ladder;

        /// <summary>The pattern's joinery for a glass: the pattern's own GetJoineryType rules (GP5's), kept as the joinery its hooks read.</summary>
        public JoineryInfo GetJoineryTypeForPattern(Glass oGlass)
        {
            JoineryI = GetJoineryType(oGlass);
            return JoineryI;
        }

        /// <summary>LadderBasePattern's ladder engine over this pattern's window, grille application, glass and data, its joinery GP5's.</summary>
        private sealed class LadderEngine : Engine
        {
            internal GP5 Pattern;

            public override BasePatternLibrary.JoineryInfo GetJoineryTypeClassForPattern()
            {
                EngineJoinery joinery = (EngineJoinery)base.GetJoineryTypeClassForPattern();
                Pattern.Fill(joinery, Pattern.JoineryI);
                return joinery;
            }
        }

        private LadderEngine Ladder
        {
            get
            {
                if (ladder == null)
                {
                    ladder = new LadderEngine { Pattern = this };
                }
                ladder.window = window;
                ladder.Grilleapp = Grilleapp;
                ladder.glass = glass;
                ladder.DataAccess = DataAccess;
                return ladder;
            }
        }

        /// <summary>GP5's joinery into the engine's: the fields of one name; GP5's counts of lites (Daylight_Opening) are the engine's OuterFrame counts.</summary>
        private void Fill(EngineJoinery e, JoineryInfo j)
        {
            e.AllDOsSame = j.AllDOsSame;
            e.DoSizing = j.DoSizing;
            e.DivisionType = (Engine.DivisionType)(int)j.DivisionType;
            // GP5's Frame start point has no engine counterpart: WeltaRia.GrillePattern's division area takes the glass for every start but the daylight opening.
            e.DivisionStartPoint = j.DivisionStartPoint == DivisionStartPointEnum.Daylight_Opening
                ? BasePatternLibrary.DivisionStartPointEnum.Daylight_Opening : BasePatternLibrary.DivisionStartPointEnum.Glass;
            e.OctagonDivision = (Engine.OctagonDivisionType)(int)j.OctagonDivision;
            e.EqualDivisionBarThickness = j.EqualDivisionBarThickness;
            e.InternalBarThickness = j.InternalBarThickness;
            e.InternalDrawn2InsideSpacer = j.InternalDrawn2InsideSpacer;
            e.InternalInsideSpacerOffset = j.InternalInsideSpacerOffset;
            e.CraftsmanCheckRail = j.CraftsmanCheckRail;
            e.CraftsmanCheckRailThickness = j.CraftsmanCheckRailThickness;
            e.CheckRailSetup = (Engine.CheckRailSetups)(int)j.CheckRailSetup;
            e.CraftsmanCheckRailThickness_ForDivision = j.CraftsmanCheckRailThickness_ForDivision;
            e.LadderType = (Engine.LadderType)(int)j.LadderType;
            e.FrankType = (Engine.FLWType)(int)j.FrankType;
            e.Prairie_Craftsman_Size = j.Prairie_Craftsman_Size;
            e.Prairie_Craftsman_StartEndPoint = (Engine.Prairie_Craftsman_StartEndPoints)(int)j.Prairie_Craftsman_StartEndPoint;
            e.CraftsmanMiddle = j.CraftsmanMiddle;
            e.NumberWideReference = ToEngine(j.NumberWideReference);
            e.NumberHighReference = ToEngine(j.NumberHighReference);
            e.LightSpeedHeightOffset = j.LightSpeedHeightOffset;
            e.LightSpeedWidthOffset = j.LightSpeedWidthOffset;
            e.SurroundSettings = new BasePatternLibrary.SurroundSettings
            {
                HasSurround = j.SurroundSettings.HasSurround,
                SurroundSillOffsetfromDLO = j.SurroundSettings.SurroundSillOffsetfromDLO,
                SurroundSideOffsetfromDLO = j.SurroundSettings.SurroundSideOffsetfromDLO,
                SurroundHeadOffsetfromDLO = j.SurroundSettings.SurroundHeadOffsetfromDLO,
                SurroundSillWidth = j.SurroundSettings.SurroundSillWidth,
                SurroundSideWidth = j.SurroundSettings.SurroundSideWidth,
                SurroundHeadWidth = j.SurroundSettings.SurroundHeadWidth,
            };
            e.CustomSpecifyValid = j.CustomSpecifyValid;
            e.AlwaysUseCustomSpecify = j.AlwaysUseCustomSpecify;
            e.CustomSpecifyRounding = (BasePatternLibrary.RoundEnum)(int)j.CustomSpecifyRounding;
            e.CustomSpecifyDirectionApplicable = (BasePatternLibrary.CustomSpecifyDirections)(int)j.CustomSpecifyDirectionApplicable;
            e.CenterValid = (Engine.CenterValidTypes)(int)j.CenterValid;
            e.ReorderGlass = j.ReorderGlass;
            e.ShowCornerDLO = j.ShowCornerDLO;
            e.ValidateCorner = j.ValidateCorner;
            e.MinPrairieCraftsmanSize = j.MinPrairieCraftsmanSize;
            e.MinCenterHorizontalDLO = j.MinCenterHorizontalDLO;
            e.MinCenterVerticalDLO = j.MinCenterVerticalDLO;
            e.MinGrilleBarSpacing = j.MinGrilleBarSpacing;
            e.MinDLODistance = j.MinDLODistance;
            e.MaxDLODistance = j.MaxDLODistance;
            e.MaxGrilleBarSpacingLimitationValue = j.MaxGrilleBarSpacingLimitationValue;
            e.RoundBarXLocationsfromGlass = j.RoundBarXLocationsfromGlass;
            e.RoundBarYLocationsfromGlass = j.RoundBarYLocationsfromGlass;
            e.RoundBarLocationsTolerance = j.RoundBarLocationsTolerance;
            e.RoundCornerDLO = (Engine.RoundTypes)(int)j.RoundCornerDLO;
            e.RoundCornerDLOTol = j.RoundCornerDLOTol;
            e.PerimeterValid = j.PerimeterValid;
        }

        /// <summary>The engine's joinery back into GP5's, after a member that takes it by reference.</summary>
        private static void ReadBack(EngineJoinery e, ref JoineryInfo j)
        {
            j.AllDOsSame = e.AllDOsSame;
            j.DoSizing = e.DoSizing;
            j.DivisionType = (DivisionType)(int)e.DivisionType;
            j.LadderType = (LadderType)(int)e.LadderType;
            j.CraftsmanCheckRail = e.CraftsmanCheckRail;
            j.CraftsmanCheckRailThickness = e.CraftsmanCheckRailThickness;
            j.CheckRailSetup = (CheckRailSetups)(int)e.CheckRailSetup;
            j.Prairie_Craftsman_Size = e.Prairie_Craftsman_Size;
            j.NumberWideReference = e.NumberWideReference == BasePatternLibrary.WideHighReference.Number_Of_Bars
                ? WideHighReference.Number_Of_Bars : WideHighReference.Daylight_Opening;
            j.NumberHighReference = e.NumberHighReference == BasePatternLibrary.WideHighReference.Number_Of_Bars
                ? WideHighReference.Number_Of_Bars : WideHighReference.Daylight_Opening;
            j.ReorderGlass = e.ReorderGlass;
            j.CustomSpecifyValid = e.CustomSpecifyValid;
            j.PerimeterValid = e.PerimeterValid;
            // The engine reads an unset (0) maximum back as Single.MinValue.
            j.MaxDLODistance = e.MaxDLODistance == float.MinValue ? 0 : e.MaxDLODistance;
        }

        /// <summary>GP5 counts lites (Daylight_Opening) or bars (Number_Of_Bars); the engine counts divisions as answered for OuterFrame and one more for any other reference.</summary>
        private static BasePatternLibrary.WideHighReference ToEngine(WideHighReference reference)
        {
            return reference == WideHighReference.Number_Of_Bars
                ? BasePatternLibrary.WideHighReference.Number_Of_Bars : BasePatternLibrary.WideHighReference.OuterFrame;
        }

        private EngineJoinery EngineJoineryOf(JoineryInfo j)
        {
            EngineJoinery e = new EngineJoinery();
            Fill(e, j);
            return e;
        }

        /// <summary>The glass's divisions wide and high (and lower wide), counting specified bars where asked (LadderBasePattern's).</summary>
        private void GetDivisionWideHigh(Glass oGlass, ref int ActualWide, ref int ActualHigh, bool AccountForSpecify, ref int ActualLowerWide)
        {
            Ladder.GetDivisionWideHigh(oGlass, ref ActualWide, ref ActualHigh, AccountForSpecify, ref ActualLowerWide);
        }

        /// <summary>The thickness of each bar across or up the glass, its per-bar check rails included (LadderBasePattern's).</summary>
        private float[] getBarthickness(Glass oGlass, string orientation, int ActualNumWideHigh, bool bReturnBottomToTop)
        {
            return Ladder.getBarthickness(oGlass, orientation, ActualNumWideHigh, bReturnBottomToTop);
        }

        /// <summary>The bars' thicknesses added up (LadderBasePattern's, private there).</summary>
        private float TotalBarWidths(float[] aBarT, bool ForDivisionCalculations, ref JoineryInfo JoineryI)
        {
            object[] args = { aBarT, ForDivisionCalculations, EngineJoineryOf(JoineryI) };
            float total = (float)EnginePrivate("TotalBarWidths").Invoke(Ladder, args);
            ReadBack((EngineJoinery)args[2], ref JoineryI);
            return total;
        }

        /// <summary>Each bar's actual thickness and location by the ladder counts and bar answers; null for the ladder types it can't place (LadderBasePattern's, private there).</summary>
        private List<BarToThickness> GetActualBarThicknessAndLocation(Glass oGlass, string BarOrientation, int ActualNumDivisions, int ActualNumBars,
            float[] alActualBarThickness, float[] alBarLocations, bool GetAllBarThicknesses)
        {
            object[] args = { oGlass, EngineJoineryOf(JoineryI), BarOrientation, ActualNumDivisions, ActualNumBars, alActualBarThickness, alBarLocations, GetAllBarThicknesses };
            IList bars = (IList)EnginePrivate("GetActualBarThicknessAndLocation").Invoke(Ladder, args);
            if (bars == null)
            {
                return null;
            }
            List<BarToThickness> result = new List<BarToThickness>();
            foreach (object bar in bars)
            {
                Type t = bar.GetType();
                result.Add(new BarToThickness
                {
                    BarNum = (int)t.GetField("BarNum").GetValue(bar),
                    BarThickness = (float)t.GetField("BarThickness").GetValue(bar),
                    BarLocation = (float)t.GetField("BarLocation").GetValue(bar),
                });
            }
            return result;
        }

        private static MethodInfo EnginePrivate(string name)
        {
            return typeof(Engine).GetMethod(name, BindingFlags.Instance | BindingFlags.NonPublic);
        }

        /// <summary>Sets the glass's Specify questions from its divisions (LadderBasePattern's).</summary>
        private void SetSpecifyValues(Glass oGlass)
        {
            Ladder.SetSpecifyValues(oGlass);
        }

        /// <summary>The glass's description for its question labels (LadderBasePattern's, over WeltaRia.GrillePattern's).</summary>
        private string GetGlassDescription(Glass oglass, List<Glass> FullGlassList, AWindow oWindow, ref JoineryInfo Joinery)
        {
            GlassList list = FullGlassList as GlassList;
            if (list == null && FullGlassList != null)
            {
                list = new GlassList();
                list.AddRange(FullGlassList);
            }
            BasePatternLibrary.JoineryInfo e = EngineJoineryOf(Joinery);
            string description = Ladder.GetGlassDescription(oglass, list, oWindow, ref e);
            if (e is EngineJoinery back)
            {
                ReadBack(back, ref Joinery);
            }
            return description;
        }

        /// <summary>The start and width of the glass's division area (WeltaRia.GrillePattern's).</summary>
        private void GetDOWidth(Glass SourceGlass, AWindow owindow, ref float DivStartX, ref float DivWidth, ref JoineryInfo JoineryI)
        {
            Ladder.GetDOWidth(SourceGlass, owindow, ref DivStartX, ref DivWidth, EngineJoineryOf(JoineryI));
        }

        /// <summary>The start and height of the glass's division area (WeltaRia.GrillePattern's).</summary>
        private void GetDOHeight(Glass SourceGlass, AWindow owindow, ref float DivStartY, ref float DivHeight, ref JoineryInfo JoineryI)
        {
            Ladder.GetDOHeight(SourceGlass, owindow, ref DivStartY, ref DivHeight, EngineJoineryOf(JoineryI));
        }

        /// <summary>Gives the question its first acceptable visible answer where its own is not (GrillePatternHelperFunctions).</summary>
        private void ValidateCurrentAnswer(Glass oGlass, Question oQ)
        {
            GrillePatternHelperFunctions.ValidateCurrentAnswer(oQ);
        }

        /// <summary>Does so for every question of the glass (GrillePatternHelperFunctions).</summary>
        private void ValidateCurrentAnswers(Glass oGlass)
        {
            GrillePatternHelperFunctions.ValidateCurrentAnswers(oGlass);
        }
    }
}
