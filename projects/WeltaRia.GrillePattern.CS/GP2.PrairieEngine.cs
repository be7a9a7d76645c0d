// Written from its callers. The prairie engine members that GP2's pieces call in
// PrairieBasePattern's own forms, and WeltaRia.GrillePattern's base members they call in other forms: GP2 derives the model's
// clsGrillePattern, so they are handed on to a PrairieBasePattern (built in
// WeltaRia.GrillePattern) over GP2's own window, grille application, glass, bars, questions and
// data, its joinery filled from GP2's JoineryInfo struct (the fields of one name, their enums by
// name, by number where the names differ) and its structures converted, as GP5.Engine.cs does for
// LadderBasePattern's ladder engine. PrairieBasePattern keeps AddSupportGrilleBars and SetAnswerVisibility private, so those two
// are reached by name. SetStandardOptions gives the pane's standard bar options from PrairieBasePattern's
// standards (the subunit's standard answers, the perimeter configuration by division type and
// mulls) and, when asked, answers the pane's "Vertical Bars" and "Horizontal Bars" with them, as
// PrairieBasePattern's SetPatternStandards does; SetStandardPrairieNum applies the standards to each pane (BasePatternLibrary's
// SetStandardNum over PrairieBasePattern's SetPatternStandards).
using System;
using System.Collections;
using System.Collections.Generic;
using System.Reflection;
using Base = WeltaRia.GrillePattern.BasePatternLibrary;
using Engine = WeltaRia.GrillePattern.PrairieBasePattern;
using EngineJoinery = WeltaRia.GrillePattern.PrairieBasePattern.JoineryInfoPrairie;

namespace WeltaRia.GrillePattern
{
    public partial class GP2
    {
        private PrairieEngine prairie;

        /// <summary>PrairieBasePattern's prairie engine over this pattern's window, grille application, glass and data, its joinery GP2's.</summary>
        private sealed class PrairieEngine : Engine
        {
            internal GP2 Pattern;

            public override Base.JoineryInfo GetJoineryTypeClassForPattern()
            {
                EngineJoinery joinery = (EngineJoinery)base.GetJoineryTypeClassForPattern();
                Pattern.Fill(joinery, Pattern.JoineryI);
                return joinery;
            }

            /// <summary>The kind of standard is the pattern's joinery's (GP2's StandardType).</summary>
            public override void GetStandardPatternProperties(Glass SourceGlass, ref Base.StandardsProperties oStandardProperties)
            {
                base.GetStandardPatternProperties(SourceGlass, ref oStandardProperties);
                StandardsPropertiesPrairie props = oStandardProperties as StandardsPropertiesPrairie;
                if (props != null)
                {
                    props.StandardType = ByName<Engine.StandardOptions>(Pattern.JoineryI.StandardType);
                }
            }

            /// <summary>GP2's own hook, over one flag a glass.</summary>
            public override void ValidateGAIandGlass(ref Dictionary<Glass, bool> Valid)
            {
                base.ValidateGAIandGlass(ref Valid);
                bool[] flags = new bool[glass.Count];
                for (int index = 0; index < glass.Count; index++)
                {
                    flags[index] = Valid[glass[index]];
                }
                Pattern.ValidateGAIandGlass(ref flags);
                for (int index = 0; index < glass.Count; index++)
                {
                    Valid[glass[index]] = flags[index];
                }
            }

            internal StandardsPropertiesPrairie Standards(Glass SourceGlass)
            {
                return GetStandardPatternPropertiesPrairie(SourceGlass);
            }
        }

        private PrairieEngine Prairie
        {
            get
            {
                if (prairie == null)
                {
                    prairie = new PrairieEngine { Pattern = this };
                }
                prairie.window = window;
                prairie.Grilleapp = Grilleapp;
                prairie.glass = glass;
                prairie.DataAccess = DataAccess;
                prairie.Questions = Questions;
                prairie.GrilleBars = GrilleBars;
                prairie.SelectedConnectionPoints = SelectedConnectionPoints;
                prairie.OriginalwindowGlassList = ToGlassList(OrigWindowGlassList);
                return prairie;
            }
        }

        private static T ByName<T>(Enum value)
        {
            return (T)Enum.Parse(typeof(T), value.ToString(), true);
        }

        private static GlassList ToGlassList(List<Glass> list)
        {
            GlassList result = list as GlassList;
            if (result == null && list != null)
            {
                result = new GlassList();
                result.AddRange(list);
            }
            return result;
        }

        /// <summary>GP2's end point for PrairieBasePattern's: measured to the bar's centre line (half a bar) or to the daylight opening.</summary>
        private static Base.DivisionType EndPoint220(DivisionType endPoint)
        {
            return endPoint == DivisionType.CenterLine ? Base.DivisionType.BrabeRen_Based_Division : Base.DivisionType.Reference_Based_Division;
        }

        /// <summary>GP2's joinery into the engine's: the fields of one name.</summary>
        private void Fill(EngineJoinery e, JoineryInfo j)
        {
            e.DivisionStartPoint = (Base.DivisionStartPointEnum)(int)j.DivisionStartPoint;
            e.LightSpeedHeightOffset = j.LightSpeedHeightOffset;
            e.LightSpeedWidthOffset = j.LightSpeedWidthOffset;
            e.LightSpeed_SillOffset = j.LightSpeed_SillOffset;
            e.LightSpeed_HeadOffset = j.LightSpeed_HeadOffset;
            e.CustomSpecifyValid = j.CustomSpecifyValid;
            e.ReorderGlass = j.ReorderGlass;
            e.BringThroughOption = (Base.BringThroughOptions)(int)j.BringThroughOption;
            e.ExteriorGrilles = Structure218(j.ExteriorGrilles, j.HasCheckrail);
            e.InteriorGrilles = Structure218(j.InteriorGrilles, j.HasCheckrail);
            e.InternalGrilles = Structure218(j.InternalGrilles, j.HasCheckrail);
            e.AllDOsSame = j.AllDOsSame;
            e.MinDaylightOpening = j.MinDaylightOpening;
            e.MaxDaylightOpening = j.MaxDaylightOpening;
            e.MinCenterVerticalDLO = j.MinCenterVerticalDLO;
            e.MinCenterHorizontalDLO = j.MinCenterHorizontalDLO;
            e.PerimeterValid = j.PerimeterValid;
            e.CenterValid = ByName<Engine.CenterValidTypes>(j.CenterValid);
            e.DivisionEndPoint = EndPoint220(j.DivisionEndPoint);
            e.VerticalAlignmentTolerance = j.VerticalAlignmentTolerance;
            e.HorizontalAlignmentTolerance = j.HorizontalAlignmentTolerance;
            e.DOSizing = j.DOSizing;
            e.upperGlassVertOffset = j.upperGlassVertOffset;
            e.SpokeOptions = ByName<Engine.SpokeOptionsEnum>(j.SpokeOptions);
            e.SplitSillBar = j.SplitSillBar;
            e.SillSupport = j.SillSupport;
            e.SupportBarPurpose = ByName<Engine.SupportBarOrientations>(j.SupportBarPurpose);
            e.VerticalSupportBarDivision = ByName<Engine.SupportBarDivision>(j.VerticalSupportBarDivision);
            e.HorizontalSupportBarDivision = ByName<Engine.SupportBarDivision>(j.HorizontalSupportBarDivision);
            e.SupportBarCustomization = new Engine.SupportBarCustomizationPerShape
            {
                HalfRoundAboveSpringline_SpringlineBarOffset = j.SupportBarCustomization.HalfRoundAboveSpringline_SpringlineBarOffset,
                QuarterRoundAboveSpringline_SupportBarAdjust = j.SupportBarCustomization.QuarterRoundAboveSpringline_SupportBarAdjust,
                ExtendedQuarterShapes_DrawBothHorizontalSupports = j.SupportBarCustomization.ExtendedQuarterShapes_DrawBothHorizontalSupports,
            };
            e.SupportBarsValid = ByName<Engine.SupportBarsValid>(j.SupportBarsValid);
            e.PatternType = ByName<Engine.PatternTypes>(j.PatternType);
            e.LockMultiDLODivisionType = j.LockMultiDLODivisionType;
            e.FrankSettings = new Engine.FrankSetting
            {
                FrankSizeVisible = j.FrankSettings.FrankSizeVisible,
                FrankDivStartPoint = ByName<Engine.FrankDivisionStartPoint>(j.FrankSettings.FrankDivStartPoint),
                FrankDivEndPoint = ByName<Engine.FrankDivisionEndPoint>(j.FrankSettings.FrankDivEndPoint),
                SecondFrankBarDivisionPoint = ByName<Engine.TopBarDivisionTypes>(j.FrankSettings.SecondFrankBarDivisionPoint),
                AllowExtraVerticalBars = j.FrankSettings.AllowExtraVerticalBars,
                ExtraBarDivisionType = EndPoint220(j.FrankSettings.ExtraBarDivisionType),
            };
            e.HeadSillIntersectionInvalid = j.HeadSillIntersectionInvalid;
            e.SpokeAngleType = ByName<Engine.SpokeAngleTypes>(j.SpokeAngleType);
            e.FrankDivType = ByName<Engine.FrankHorBarDivisionType>(j.FrankDivType);
            e.AllowOctagonSettings = j.AllowOctagonSettings;
        }

        private EngineJoinery EngineJoineryOf(JoineryInfo j)
        {
            EngineJoinery e = new EngineJoinery();
            Fill(e, j);
            return e;
        }

        private static Engine.Offsets ToEngine(Offsets offsets)
        {
            return new Engine.Offsets { HeadOffsets = offsets.HeadOffsets, LeftOffsets = offsets.LeftOffsets, RightOffsets = offsets.RightOffsets, SillOffsets = offsets.SillOffsets };
        }

        private static Offsets FromEngine(Engine.Offsets offsets)
        {
            return new Offsets { HeadOffsets = offsets.HeadOffsets, LeftOffsets = offsets.LeftOffsets, RightOffsets = offsets.RightOffsets, SillOffsets = offsets.SillOffsets };
        }

        private static MethodInfo EnginePrivate(string name)
        {
            return typeof(Engine).GetMethod(name, BindingFlags.Instance | BindingFlags.NonPublic);
        }

        /// <summary>Each side's ladder bar offsets, and the support bar places of an arched full frame (PrairieBasePattern's).</summary>
        private void GetOffsets(Glass oglass, SegmentList DLOSegList, LadderSegs Ladders, DivisionStartPointEnum DivStartPoint, DivisionType divEndPoint, ref Offsets Offsets, ref double[] SupportBarLoc)
        {
            Engine.LadderSegs ladders = new Engine.LadderSegs { LadderCount = Ladders.LadderCount };
            ladders.Head = Ladders.Head;
            ladders.LeftSide = Ladders.LeftSide;
            ladders.RightSide = Ladders.RightSide;
            ladders.Sill = Ladders.Sill;
            Engine.Offsets offsets = ToEngine(Offsets);
            Prairie.GetOffsets(oglass, DLOSegList, ladders, (Engine.DivisionStartPointEnum)(int)DivStartPoint, EndPoint220(divEndPoint), ref offsets, ref SupportBarLoc);
            Offsets = FromEngine(offsets);
        }

        /// <summary>The support bars of one side of the pane (PrairieBasePattern's, private there).</summary>
        private GrilleBarList AddSupportGrilleBars(Glass oGlass, CompSegment CurrentTempCSeg, CompSegment[] TempCSegs, ref GrilleBarList oGBList, ref Offsets oOffsets, ref JoineryInfo JoineryType, bool BPrevVertT, bool bPrevHorzT)
        {
            object[] args = { oGlass, ToComp218(new[] { CurrentTempCSeg })[0], ToComp218(TempCSegs), oGBList, ToEngine(oOffsets), EngineJoineryOf(JoineryType), BPrevVertT, bPrevHorzT };
            GrilleBarList bars = (GrilleBarList)EnginePrivate("AddSupportGrilleBars").Invoke(Prairie, args);
            oGBList = (GrilleBarList)args[3];
            oOffsets = FromEngine((Engine.Offsets)args[4]);
            return bars;
        }

        /// <summary>Which bring-through questions the pane shows and how they are answered (PrairieBasePattern's), all lites alike or not.</summary>
        private void SetBringThroughVisibility(Glass SourceGlass, bool AllDOsSame)
        {
            JoineryInfo kept = JoineryI;
            JoineryI.AllDOsSame = AllDOsSame;
            try
            {
                Prairie.SetBringThroughVisibility(SourceGlass);
            }
            finally
            {
                JoineryI = kept;
            }
        }

        /// <summary>Which bar-count answers the pane offers (PrairieBasePattern's, private there).</summary>
        private void SetAnswerVisibility(Glass SourceGlass)
        {
            EnginePrivate("SetAnswerVisibility").Invoke(Prairie, new object[] { SourceGlass });
        }

        private GrilleBarList GetPreviousHorizontalGrilleBars(Glass SourceGlass)
        {
            return Prairie.GetPreviousHorizontalGrilleBars(SourceGlass);
        }

        private GrilleBarList GetPreviousVerticalGrilleBars(Glass SourceGlass)
        {
            return Prairie.GetPreviousVerticalGrilleBars(SourceGlass);
        }

        private GrilleBarList GetPreviousPoints(Glass oGlass)
        {
            return Prairie.GetPreviousPoints(oGlass);
        }

        /// <summary>Counts the pane's lites by the given joinery (PrairieBasePattern's).</summary>
        private void CalcNumLites(Glass Glass, ref JoineryInfo Joinery)
        {
            JoineryI = Joinery;
            Prairie.CalcNumLites(Glass);
        }

        /// <summary>Resyncs each glass's questions to the pattern's (WeltaRia.GrillePattern's).</summary>
        private void Validate_Questions()
        {
            Prairie.Validate_Questions();
        }

        /// <summary>Checks each glass against its subunit's "Valid For Grilles" and the pattern's own hook (WeltaRia.GrillePattern's).</summary>
        private void ValidateGAIandGlass()
        {
            Prairie.ValidateGAIandGlass();
        }

        /// <summary>The glass's place in the unit, for its question labels (PrairieBasePattern's, over WeltaRia.GrillePattern's), by this pattern's joinery.</summary>
        private string GetGlassDescription(Glass oglass, List<Glass> FullGlassList, AWindow oWindow)
        {
            Base.JoineryInfo joinery = EngineJoineryOf(JoineryI);
            return Prairie.GetGlassDescription(oglass, ToGlassList(FullGlassList), oWindow, ref joinery);
        }

        /// <summary>Labels the glass's questions by its place (WeltaRia.GrillePattern's, which takes the glass and its description).</summary>
        private void SetGlassQuestionDescriptions(Glass SourceGlass, string GlassDescription, bool First)
        {
            Prairie.SetGlassQuestionDescriptions(SourceGlass, GlassDescription);
        }

        /// <summary>The pane's standard bar options (PrairieBasePattern's standards); with SetAnswers the pane's bar questions take them.</summary>
        private void SetStandardOptions(Glass SourceGlass, ref HorizontalBarOptions HorzOptions, ref VerticalBarOptions VertOptions, bool SetAnswers)
        {
            Engine.StandardsPropertiesPrairie standards = Prairie.Standards(SourceGlass);
            if (standards == null)
            {
                return;
            }
            HorizontalBarOptions horz;
            VerticalBarOptions vert;
            if (Enum.TryParse(standards.StandardHorzBars.ToString(), out horz))
            {
                HorzOptions = horz;
            }
            if (Enum.TryParse(standards.StandardVertBars.ToString(), out vert))
            {
                VertOptions = vert;
            }
            if (SetAnswers)
            {
                AnswerStandard(SourceGlass.Questions["Vertical Bars"], standards.StandardVertBars.ToString());
                AnswerStandard(SourceGlass.Questions["Horizontal Bars"], standards.StandardHorzBars.ToString());
            }
        }

        /// <summary>Answers the question with the option's answer ("Left_And_Right" is "Left & Right").</summary>
        private static void AnswerStandard(Question question, string option)
        {
            Answer answer = question?.Answers[option.Replace("_And_", " & ").Replace("_", " ")];
            if (answer != null)
            {
                question.SetCurrentAnswerAndAnsweredBy(answer, TormeVex.AnsweredBy.Standards);
            }
        }

        /// <summary>Applies the prairie standards to each pane (WeltaRia.GrillePattern's SetStandardNum, PrairieBasePattern's SetPatternStandards).</summary>
        private void SetStandardPrairieNum()
        {
            foreach (Glass pane in glass)
            {
                Prairie.SetStandardNum(pane);
            }
        }
    }
}
