// Written from its callers. The renaissance engine members that GP12's
// Initialize, QuestionChangeLogic and ApplyLayout call and that no piece of GP12 holds. They hand
// on to RenaissanceBasePattern and BasePatternLibrary, the built VB renaissance engine,
// over this pattern's window, grille application, glass, questions and library, the engine's joinery
// converted from GP12's own JoineryInfo (its enums carry the engine's numbers); the surround and
// its overall box hand on to DrawSurroundRoutines. DefaultNumSpokes is private in RenaissanceBasePattern and is
// written here over GP12's JoineryInfo. GP12's lines keep the model's pane list as a GlassList.
using System;
using System.Collections.Generic;
using TormeVex;

namespace WeltaRia.GrillePattern
{
    public partial class GP12
    {
        /// <summary>
        /// RenaissanceBasePattern's renaissance engine over the pattern: its joinery is the pattern's JoineryI, its
        /// grille application and glass validity the pattern's own ValidateGAIandGlass rule.
        /// </summary>
        private sealed class RenaissanceEngine : RenaissanceBasePattern
        {
            private readonly GP12 pattern;

            public RenaissanceEngine(GP12 pattern)
            {
                this.pattern = pattern;
                window = pattern.window;
                Grilleapp = pattern.Grilleapp;
                glass = pattern.glass;
                DataAccess = pattern.DataAccess;
                LibraryObject = pattern.LibraryObject;
                Questions = pattern.Questions;
                GrilleBars = pattern.GrilleBars;
            }

            /// <summary>The engine's joinery: the renaissance class filled from the pattern's JoineryI, field by field.</summary>
            public override BasePatternLibrary.JoineryInfo GetJoineryTypeClassForPattern()
            {
                JoineryInfoRenaissance ji = (JoineryInfoRenaissance)base.GetJoineryTypeClassForPattern();
                GP12.JoineryInfo p = pattern.JoineryI;
                ji.DivisionType = (BasePatternLibrary.DivisionType)(int)p.DivisionType;
                ji.DivisionStartPoint = (BasePatternLibrary.DivisionStartPointEnum)(int)p.DivisionStartPoint;
                ji.LightSpeedHeightOffset = p.LightSpeedHeightOffset;
                ji.LightSpeedWidthOffset = p.LightSpeedWidthOffset;
                ji.WideHighReference = (BasePatternLibrary.WideHighReference)(int)p.WideHighReference;
                ji.CustomSpecifyValid = p.CustomSpecifyValid;
                ji.CustomSpecifyRounding = (BasePatternLibrary.RoundEnum)(int)p.CustomSpecifyRounding;
                ji.CustomSpecifyDirectionApplicable = (BasePatternLibrary.CustomSpecifyDirections)(int)p.CustomSpecifyDirectionApplicable;
                ji.ReorderGlass = p.ReorderGlass;
                ji.BringThroughOption = (BasePatternLibrary.BringThroughOptions)(int)p.BringThroughOption;
                ji.RoundBarXLocationsfromGlass = p.RoundBarXLocationsfromGlass;
                ji.RoundBarYLocationsfromGlass = p.RoundBarYLocationsfromGlass;
                ji.RoundBarLocationsTolerance = p.RoundBarLocationsTolerance;
                ji.PatternConfig = (PatternConfiguration)(int)p.PatternConfig;
                ji.HorizontalDivisionType = (HorizontalDivisionType)(int)p.HorizontalDivisionType;
                ji.HorizontalDivisionReference = (HorizontalDivisionReference)(int)p.HorizontalDivisionReference;
                ji.RadiusDivisionType = (RadiusDivisionType)(int)p.RadiusDivisionType;
                ji.MultipleRadiusDivisionType = (AdditionalRadiusDivisionType)(int)p.MultipleRadiusDivisionType;
                ji.MultipleRadiusStemWidth = p.MultipleRadiusStemWidth;
                ji.SpokeAngleType = (SpokeAngleType)(int)p.SpokeAngleType;
                ji.SpecifySpokeAngle = p.SpecifySpokeAngle;
                ji.SpecifyMinSpokeAngle = p.SpecifyMinSpokeAngle;
                ji.SpecifyMaxSpokeAngle = p.SpecifyMaxSpokeAngle;
                ji.SpecifySpokeAngleBelowCorner = p.SpecifySpokeAngleBelowCorner;
                ji.SpokeJoinery = (SpokeJoinery)(int)p.SpokeJoinery;
                ji.FlankerSpokeValidationBehavior = (TriCornerAboveCornerBehavior)(int)p.FlankerSpokeValidationBehavior;
                ji.MinimumFlankerVertical = p.MinimumFlankerVertical;
                ji.MinimumSpokeAngle = p.MinimumSpokeAngle;
                ji.MinimumFlankerVertical_fromHorizontalNotch = p.MinimumFlankerVertical_fromHorizontalNotch;
                ji.MaxNumberOfRadiusBars = p.MaxNumberOfRadiusBars;
                ji.RadiusSpecifiedValue = p.RadiusSpecifiedValue;
                ji.CornerSpokeIntersection = (CornerSpokeIntersectionType)(int)p.CornerSpokeIntersection;
                ji.TriCornerType = (TriCornerConstruction)(int)p.TriCornerType;
                ji.UnlockLowerPattern = p.UnlockLowerPattern;
                ji.TwoWideVisible = p.TwoWideVisible;
                ji.CenterVerticalContinuous = p.CenterVerticalContinuous;
                ji.Patterntype = (PatternType)(int)p.Patterntype;
                ji.BorderValid = p.BorderValid;
                ji.BorderSize = p.BorderSize;
                ji.DefaultBorderSize = p.DefaultBorderSize;
                ji.SplitHubValid = p.SplitHubValid;
                ji.ClosedHubValid = p.ClosedHubValid;
                ji.SolidHubSettings = new SolidHubSettings
                {
                    SolidHubValid = p.SolidHubSettings.SolidHubValid,
                    SolidHubOffsetFromDO = p.SolidHubSettings.SolidHubOffsetFromDO,
                    SolidHubXOffsetFromDO = p.SolidHubSettings.SolidHubXOffsetFromDO,
                    SolidHubRadius = p.SolidHubSettings.SolidHubRadius,
                    SolidHubEqualDO = p.SolidHubSettings.SolidHubEqualDO
                };
                ji.TopHorizontalLadderValid = p.TopHorizontalLadderValid;
                ji.LockMultiDLODivisionType = p.LockMultiDLODivisionType;
                ji.MatchTopEdgeDLO = p.MatchTopEdgeDLO;
                ji.MatchDLOOffset = p.MatchDLOOffset;
                ji.VerticalAlignment = (VerticalAlignmentOptions)(int)p.VerticalAlignment;
                ji.SpokeDefaulting = (SpokeDefaultOptions)(int)p.SpokeDefaulting;
                ji.InteriorGrilles.SurroundSettings.HasSurround = p.SurroundSettings.HasSurround;
                ji.InteriorGrilles.SurroundSettings.SurroundSillOffsetfromDLO = p.SurroundSettings.SurroundSillOffsetfromDLO;
                ji.InteriorGrilles.SurroundSettings.SurroundSideOffsetfromDLO = p.SurroundSettings.SurroundSideOffsetfromDLO;
                ji.InteriorGrilles.SurroundSettings.SurroundHeadOffsetfromDLO = p.SurroundSettings.SurroundHeadOffsetfromDLO;
                ji.InteriorGrilles.SurroundSettings.SurroundSillWidth = p.SurroundSettings.SurroundSillWidth;
                ji.InteriorGrilles.SurroundSettings.SurroundSideWidth = p.SurroundSettings.SurroundSideWidth;
                ji.InteriorGrilles.SurroundSettings.SurroundHeadWidth = p.SurroundSettings.SurroundHeadWidth;
                return ji;
            }

            /// <summary>The engine's glass validity hook: the pattern's own ValidateGAIandGlass rule, over the glass in order.</summary>
            public override void ValidateGAIandGlass(ref Dictionary<Glass, bool> Valid)
            {
                base.ValidateGAIandGlass(ref Valid);
                bool[] valid = new bool[glass.Count];
                for (int i = 0; i < glass.Count; i++)
                    valid[i] = Valid[glass[i]];
                pattern.ValidateGAIandGlass(ref valid);
                for (int i = 0; i < glass.Count; i++)
                    Valid[glass[i]] = valid[i];
            }
        }

        private RenaissanceEngine engine;

        /// <summary>The engine over the pattern's current window, grille application, glass and questions.</summary>
        private RenaissanceEngine Engine
        {
            get
            {
                if (engine == null)
                    engine = new RenaissanceEngine(this);
                engine.window = window;
                engine.Grilleapp = Grilleapp;
                engine.glass = glass;
                engine.DataAccess = DataAccess;
                engine.LibraryObject = LibraryObject;
                engine.Questions = Questions;
                engine.GrilleBars = GrilleBars;
                return engine;
            }
        }

        /// <summary>Gives each pane the pattern's questions, keeping its answers (WeltaRia.GrillePattern's), once until a pane has none.</summary>
        private void Validate_Questions()
        {
            Engine.Validate_Questions_Called = m_Validate_Questions_Called;
            Engine.Validate_Questions();
            m_Validate_Questions_Called = Engine.Validate_Questions_Called;
        }

        /// <summary>The grille division each pane allows (WeltaRia.GrillePattern's, with the pattern's ValidateGAIandGlass rule).</summary>
        private void ValidateGAIandGlass()
        {
            Engine.ValidateGAIandGlass();
        }

        /// <summary>The pane's question and answer visibility (WeltaRia.GrillePattern's question filtering, with RenaissanceBasePattern's renaissance filtering).</summary>
        private void SetVisibility(Glass oGlass)
        {
            Engine.GrillePatternQuestionFilteringBase(oGlass);
        }

        /// <summary>The pane's standard wide, high, radius and spoke counts (RenaissanceBasePattern's SetPatternStandards, as WeltaRia.GrillePattern's SetStandardNum calls it).</summary>
        private void SetStandards(Glass oGlass)
        {
            Engine.SetPatternStandards(oGlass);
        }

        /// <summary>Lays the renaissance pattern over the pane (RenaissanceBasePattern's ApplyGrillePattern).</summary>
        private void ApplyRenaissancePattern(Glass oGlass)
        {
            Engine.ApplyGrillePattern(oGlass);
        }

        private void SetSpecifyVisibility(Glass oGlass)
        {
            Engine.SetSpecifyVisibility(oGlass);
        }

        private void SetSpecifyValues(Glass oGlass)
        {
            Engine.SetSpecifyValues(oGlass);
        }

        private void ValidateSpecifyOptions(Glass oGlass)
        {
#pragma warning disable CS0618 // RenaissanceBasePattern's one-argument form, which GP12's lines call
            Engine.ValidateSpecifyOptions(oGlass);
#pragma warning restore CS0618
        }

        private void ValidateSpecifyOptions(Glass oGlass, Question oChangedQ, Question oPrevChangedQ)
        {
            Engine.ValidateSpecifyOptions(oGlass, oChangedQ, oPrevChangedQ);
        }

        /// <summary>
        /// Defaults the number of spokes answer from the number wide (RenaissanceBasePattern's): two fewer a radius bar
        /// past the first, three on a ladder or border where the joinery says so; an unanswered
        /// question stays unanswered. (RenaissanceBasePattern's also counts one more wide on a division-line
        /// reference, which GP12's WideHighReference does not hold.)
        /// </summary>
        private void DefaultNumSpokes(Glass oGlass, int NumberWide)
        {
            int NumSpokes = (int)Math.Round(NumberWide - 1 - ((oGlass.Questions["Number Of Radius Bars"].CurrentFloatValue - 1) * 2));
            switch (oGlass.Questions["Pattern Configuration"].CurrentStringValue)
            {
                case "Ladder":
                case "Border":
                case "Ladder Prairie":
                    if (JoineryI.SpokeDefaulting == SpokeDefaultOptions.Always3forLadder_Border)
                        NumSpokes = 3;
                    break;
            }
            Question spokes = oGlass.Questions["Number of Spokes"];
            if (spokes.CurrentAnswerBackendName != "Unanswered")
                spokes.SetCurrentAnswerAndAnsweredBy(spokes.Answers[Convert.ToString(NumSpokes)], AnsweredBy.System);
        }

        /// <summary>
        /// The model's pane list as the GlassList GP12's lines keep (WeltaRia.GrillePattern's type): the list itself
        /// where it is one, else a GlassList of the same panes in the same order.
        /// </summary>
        private static GlassList AsGlassList(List<Glass> panes)
        {
            GlassList list = panes as GlassList;
            if (list == null)
            {
                list = new GlassList();
                list.AddRange(panes);
            }
            return list;
        }

        private GrilleBarList DrawSurround(SegmentList oSegList, WindowTypes Shape, float SurroundSillOffset, float SurroundSideOffset, float SurroundHeadOffset,
            float SurroundSillWidth, float SurroundSideWidth, float SurroundHeadWidth, ref SegmentList ISSurround)
        {
            return DrawSurroundRoutines.DrawSurround(oSegList, Shape, SurroundSillOffset, SurroundSideOffset, SurroundHeadOffset,
                SurroundSillWidth, SurroundSideWidth, SurroundHeadWidth, ref ISSurround);
        }

        private void GetOAValues(SegmentList SegList, ref float sngStartX, ref float sngStartY, ref float sngWidth, ref float sngHeight)
        {
            DrawSurroundRoutines.GetOAValues(SegList, ref sngStartX, ref sngStartY, ref sngWidth, ref sngHeight);
        }
    }
}
