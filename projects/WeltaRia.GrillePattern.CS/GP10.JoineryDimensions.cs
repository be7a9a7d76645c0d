/*
 * Works out the joinery offsets for a hub-and-spoke grille on one piece of glass and writes them
 * into a JoineryInfo passed by reference. SetRadiusSpokeSettings reads the glass's hub type and
 * spoke count, then branches on the Grilleapp.GAI value and on which of two window-shape groups
 * the glass falls in, to set SPO, SPOx and the radius centre offsets. StandardSpokeAngles and
 * LookupStandardSpokeAngles turn a table lookup into a list of spoke angles, SetSolidHubSettings
 * fills the solid hub size and offsets, and StandardHubSettings hands off to the standard hub
 * helpers. All of them read the class's window and Grilleapp members and write into the same
 * JoineryInfo. Call order matters: SetRadiusSpokeSettings reads SpokeAngleType, which
 * StandardSpokeAngles can set to Specified, and under GAI 5 SetSolidHubSettings adjusts its
 * offsets by surround values already in TempJI.
 */
using System;
using System.Collections.Generic;
using System.Diagnostics;
using System.Linq;
using System.Drawing;
using Microsoft.VisualBasic;
using Microsoft.VisualBasic.CompilerServices;
namespace WeltaRia.GrillePattern
{
    public partial class GP10 : clsGrillePattern
    {
        // Process Radius and spoke settings
        private void SetRadiusSpokeSettings(ref JoineryInfo TempJI, Glass oGlass, AWindow oWindow)
        {
            // Sets the spoke offsets SPO and SPOx and the radius centre offsets from the glass and
            // hub answers. The result depends on three choices made in turn: the GAI value (5, 10,
            // 15 or 20); whether the FENMERO shape is in the first shape group (LightSpeed,
            // StaticDual, the triples and similar) or the second (StaticRound, StaticEllipse, Tee,
            // the circles, StaticOctagon); and the hub type. A shape in neither group, or any
            // other GAI value, leaves these fields unchanged apart from the SPOx adjustment at the
            // end.
            HubType tempHubType = default;
            int iNumSpokes = 0;
            FacingTypes oGlassFacing = default;
            widow_calls.WindowTypes HBShape = default;
            string sBarColor = "";

            // Bar thickness drives the offsets for the second shape group: half the bar, sometimes
            // less 0.25. With a 0.625 bar that gives 0.3125 or 0.0625.
            float lBarThickness = Grilleapp.BarThickness;

            float DLO_Y = default, GlassX = default, GlassWidth = default;
            DLO_Y = 0;
            GlassX = 0;
            GlassWidth = 0;
            float GlassY = 0;
            Question oQuestion;
            // rpo is subtracted in every DLO-based SPO and radius formula below.
            float rpo = GetRPO();
            // GetDOHeight and GetDOWidth fill DLO_Y, GlassY, GlassX and GlassWidth by reference,
            // so they must run before any offset below; a value they leave untouched stays 0 from
            // the initialisers above. The offsets are then measured against the class's window
            // member (StartX, StartY, Width), while these two calls receive the oWindow parameter.
            GetDOHeight( oGlass,  oWindow, ref DLO_Y, ref GlassY, ref TempJI);
            GetDOWidth( oGlass,  oWindow, ref GlassX, ref GlassWidth, ref TempJI);

            GetGlassShape( oGlass, ref HBShape, ref oGlassFacing);
            // This overwrites the shape from GetGlassShape, so every shape test in this method
            // uses the FENMERO shape of the glass.
            HBShape = GetFENMEROGlassShape( oGlass,  oWindow);
            // Maps the Hub Type answer to a HubType by case-sensitive exact match. "Closed Hub"
            // maps to HubType.None, and any other value not listed falls to SolidHub. If the glass
            // has no Hub Type question, the variable keeps its default enum value.
            oQuestion = oGlass.Questions["Hub Type"];
            if ((oQuestion != null))
            {
                string tmpSwitchVar0 = oQuestion.CurrentStringValue;
                if ((string.Compare(tmpSwitchVar0, "Open Hub", false) == 0))
                {
                    tempHubType = HubType.OpenHub;
                }
                else if ((string.Compare(tmpSwitchVar0, "Split Hub", false) == 0))
                {
                    tempHubType = HubType.SplitHub;
                }
                else if ((string.Compare(tmpSwitchVar0, "Closed Hub", false) == 0))
                {
                    tempHubType = HubType.None;
                }
                else if ((string.Compare(tmpSwitchVar0, "Solid Split Hub", false) == 0))
                {
                    tempHubType = HubType.SplitHubWithSolidHub;
                }
                else if ((string.Compare(tmpSwitchVar0, "Small Open Hub", false) == 0))
                {
                    tempHubType = HubType.SmallOpenHub;
                }
                else
                {
                    tempHubType = HubType.SolidHub;
                }
            }

            // The spoke count comes from the glass's Number of Spokes answer, rounded with
            // Math.Round's default to-even rule (2.5 becomes 2, 3.5 becomes 4). With no question
            // or no answer it stays 0, which matches none of the "3" or "5" checks below.
            oQuestion = oGlass.Questions["Number of Spokes"];
            if ((oQuestion != null) && (oQuestion.CurrentAnswer != null))
                iNumSpokes = (int)Math.Round((double)oQuestion.CurrentAnswer.FloatValue);

            // GAI is compared as text, so only the exact strings "5", "10", "15" and "20" select a
            // branch.
            string tmpSwitchVar1 = Grilleapp.GAI.ToString();
            if ((tmpSwitchVar1 == "5")) // Option 1 089WD600
            {
                string tmpSwitchVar2 = Convert.ToString(HBShape);
                // First shape group. Shape tests compare the enum's name text, which gives the
                // same outcome as comparing the enum values; the single | evaluates every
                // comparison rather than stopping at the first match.
                if ((tmpSwitchVar2 == $"{widow_calls.WindowTypes.LightSpeed}") | (tmpSwitchVar2 == $"{widow_calls.WindowTypes.StaticLightSpeed}") | (tmpSwitchVar2 == $"{widow_calls.WindowTypes.StaticDual}") | (tmpSwitchVar2 == $"{widow_calls.WindowTypes.StaticLightSpeedTriple}") | (tmpSwitchVar2 == $"{widow_calls.WindowTypes.LightspeedDual}") | (tmpSwitchVar2 == $"{widow_calls.WindowTypes.StaticDualTriple}") | (tmpSwitchVar2 == $"{widow_calls.WindowTypes.StaticTriple}"))
                {
                    // Only None, OpenHub and SolidHub are handled here; SplitHub,
                    // SplitHubWithSolidHub and SmallOpenHub leave SPO and SPOx as they were before
                    // the call.
                    switch (tempHubType)
                    {
                        case HubType.None:
                        case HubType.OpenHub:
                        case HubType.SolidHub:
                            {
                                // Default offset from the DLO: for example DLO_Y 10, window.StartY
                                // 2 and rpo 0.5 give 7.5. SPOx is copied after every assignment,
                                // so the two stay equal in this branch.
                                TempJI.SPO = (float)(DLO_Y - window.StartY - rpo);
                                TempJI.SPOx = TempJI.SPO;
                                string tmpSwitchVar3 = Convert.ToString(oGlass.GlassFacing);
                                // Facing overrides the default. Bottom measures from the right:
                                // window.Width 40, GlassX 5 and GlassWidth 30 give 40 - 35 = 5.
                                // Top measures from the left: GlassX 5 and window.StartX 0 give 5.
                                // Any other facing keeps the DLO value.
                                if ((tmpSwitchVar3 == $"{FacingTypes.Bottom}"))
                                {
                                    TempJI.SPO = (float)(window.Width - (GlassX + GlassWidth));
                                    TempJI.SPOx = TempJI.SPO;
                                }
                                else if ((tmpSwitchVar3 == $"{FacingTypes.Top}"))
                                {
                                    TempJI.SPO = (float)(GlassX - window.StartX);
                                    TempJI.SPOx = TempJI.SPO;
                                }

                                // Tested after the facing, so a StaticCircle glass always ends
                                // with 0 whatever its facing. This test reads oGlass.GlassShape,
                                // not the FENMERO shape used to pick the branch.
                                string tmpSwitchVar4 = Convert.ToString(oGlass.GlassShape);
                                if ((tmpSwitchVar4 == $"{widow_calls.WindowTypes.StaticCircle}"))
                                {
                                    TempJI.SPO = 0.0f;
                                    TempJI.SPOx = TempJI.SPO;
                                }

                                break;
                            }
                    }

                    // Set for every hub type, including the ones the switch skipped, by the same
                    // DLO-then-facing rule as SPO, with the Y value kept equal to it. There is no
                    // StaticCircle override for these fields.
                    TempJI.Radius_Center_Point_Offset = (float)(DLO_Y - window.StartY - rpo);
                    TempJI.Radius_Center_Point_Offset_Y = TempJI.Radius_Center_Point_Offset;
                    string tmpSwitchVar5 = Convert.ToString(oGlass.GlassFacing);
                    if ((tmpSwitchVar5 == $"{FacingTypes.Bottom}"))
                    {
                        TempJI.Radius_Center_Point_Offset = (float)(window.Width - (GlassX + GlassWidth));
                        TempJI.Radius_Center_Point_Offset_Y = TempJI.Radius_Center_Point_Offset;
                    }
                    else if ((tmpSwitchVar5 == $"{FacingTypes.Top}"))
                    {
                        TempJI.Radius_Center_Point_Offset = GlassX - window.StartX;
                        TempJI.Radius_Center_Point_Offset_Y = TempJI.Radius_Center_Point_Offset;
                    }
                }
                else if ((tmpSwitchVar2 == $"{widow_calls.WindowTypes.StaticRound}") | (tmpSwitchVar2 == $"{widow_calls.WindowTypes.StaticEllipse}") | (tmpSwitchVar2 == $"{widow_calls.WindowTypes.Tee}") | (tmpSwitchVar2 == $"{widow_calls.WindowTypes.LightspeedCircle}") | (tmpSwitchVar2 == $"{widow_calls.WindowTypes.StaticCircle}") | (tmpSwitchVar2 == $"{widow_calls.WindowTypes.StaticOctagon}") | (tmpSwitchVar2 == $"{widow_calls.WindowTypes.StaticLightSpeedCircle}"))
                {
                    // Second shape group. Here only None and OpenHub set SPO, both from the bar
                    // thickness: a 0.709 bar gives 0.1045 for None and 0.3545 for OpenHub. Other
                    // hub types keep SPO from before the call.
                    switch (tempHubType)
                    {
                        case HubType.None:
                            {
                                TempJI.SPO = (float)(lBarThickness / 2.0f - 0.25);
                                break;
                            }

                        case HubType.OpenHub:
                            {
                                TempJI.SPO = (float)(lBarThickness / 2.0f);
                                break;
                            }
                    }

                    // SPOx is set only for Bottom and Top facings; any other facing keeps its
                    // value from before the call, so SPO and SPOx can differ in this group.
                    string tmpSwitchVar6 = Convert.ToString(oGlass.GlassFacing);
                    if ((tmpSwitchVar6 == $"{FacingTypes.Bottom}"))
                    {
                        TempJI.SPOx = (float)(window.Width - (GlassX + GlassWidth));
                    }
                    else if ((tmpSwitchVar6 == $"{FacingTypes.Top}"))
                    {
                        TempJI.SPOx = (float)(GlassX - window.StartX);
                    }

                    TempJI.Radius_Center_Point_Offset = (float)(lBarThickness / 2.0f - 0.25);  // if a round open hub
                    TempJI.Radius_Center_Point_Offset_Y = (float)(lBarThickness / 2.0f - 0.25);  // if a round open hub
                    // Facing replaces only the X radius offset; Radius_Center_Point_Offset_Y keeps
                    // the bar-based value, so for Bottom and Top facings the two differ.
                    string tmpSwitchVar7 = Convert.ToString(oGlass.GlassFacing);
                    if ((tmpSwitchVar7 == $"{FacingTypes.Bottom}"))
                    {
                        TempJI.Radius_Center_Point_Offset = (float)(window.Width - (GlassX + GlassWidth));
                    }
                    else if ((tmpSwitchVar7 == $"{FacingTypes.Top}"))
                    {
                        TempJI.Radius_Center_Point_Offset = (float)(GlassX - window.StartX);
                    }
                }
            }
            else if ((tmpSwitchVar1 == "10")) // FlushBead Din 089WD900
            {
                // Internal spacers are assumed on unless the application-level Internal Spacers
                // answer has the backend name "None" (case-sensitive). A missing question or
                // answer keeps them on. The flag is read from Grilleapp.Questions, not from the
                // glass.
                bool useInternalSpacers;
                useInternalSpacers = true;
                oQuestion = Grilleapp.Questions["Internal Spacers"];
                if ((oQuestion != null) && (oQuestion.CurrentAnswer != null))
                {
                    string tmpSwitchVar8 = oQuestion.CurrentAnswer.BackendName;
                    if ((string.Compare(tmpSwitchVar8, "None", false) == 0))
                    {
                        useInternalSpacers = false;
                    }
                }

                string tmpSwitchVar9 = Convert.ToString(HBShape);
                if ((tmpSwitchVar9 == $"{widow_calls.WindowTypes.LightSpeed}") | (tmpSwitchVar9 == $"{widow_calls.WindowTypes.StaticLightSpeed}") | (tmpSwitchVar9 == $"{widow_calls.WindowTypes.StaticDual}") | (tmpSwitchVar9 == $"{widow_calls.WindowTypes.StaticLightSpeedTriple}") | (tmpSwitchVar9 == $"{widow_calls.WindowTypes.LightspeedDual}") | (tmpSwitchVar9 == $"{widow_calls.WindowTypes.StaticDualTriple}") | (tmpSwitchVar9 == $"{widow_calls.WindowTypes.StaticTriple}"))
                {
                    // Hub type is compared by name, so only SolidHub and None get their own
                    // handling; every other hub type goes to the final else.
                    string tmpSwitchVar10 = Convert.ToString(tempHubType);
                    if ((tmpSwitchVar10 == $"{HubType.SolidHub}"))
                    {
                        if (useInternalSpacers)
                        {
                            // With internal spacers, every solid hub offset is 0.25 less than the
                            // plain DLO or facing value: 7.5 becomes 7.25 in the earlier example,
                            // and a StaticCircle glass ends at -0.25 instead of 0.
                            TempJI.SPO = (float)(DLO_Y - window.StartY - rpo - 0.25);
                            TempJI.SPOx = TempJI.SPO;
                            string tmpSwitchVar11 = Convert.ToString(oGlass.GlassFacing);
                            if ((tmpSwitchVar11 == $"{FacingTypes.Bottom}"))
                            {
                                TempJI.SPO = (float)(window.Width - (GlassX + GlassWidth) - 0.25);
                                TempJI.SPOx = TempJI.SPO;
                            }
                            else if ((tmpSwitchVar11 == $"{FacingTypes.Top}"))
                            {
                                TempJI.SPO = (float)(GlassX - window.StartX - 0.25);
                                TempJI.SPOx = TempJI.SPO;
                            }

                            string tmpSwitchVar12 = Convert.ToString(oGlass.GlassShape);
                            if ((tmpSwitchVar12 == $"{widow_calls.WindowTypes.StaticCircle}"))
                            {
                                TempJI.SPO = (float)-0.25;
                                TempJI.SPOx = TempJI.SPO;
                            }
                        }
                        else
                        {
                            // Without spacers the values follow the GAI 5 rule: DLO value, then
                            // the facing override, then 0 for StaticCircle glass.
                            TempJI.SPO = (float)(DLO_Y - window.StartY - rpo);
                            TempJI.SPOx = TempJI.SPO;
                            string tmpSwitchVar13 = Convert.ToString(oGlass.GlassFacing);
                            if ((tmpSwitchVar13 == $"{FacingTypes.Bottom}"))
                            {
                                TempJI.SPO = (float)(window.Width - (GlassX + GlassWidth));
                                TempJI.SPOx = TempJI.SPO;
                            }
                            else if ((tmpSwitchVar13 == $"{FacingTypes.Top}"))
                            {
                                TempJI.SPO = GlassX - window.StartX;
                                TempJI.SPOx = TempJI.SPO;
                            }

                            string tmpSwitchVar14 = Convert.ToString(oGlass.GlassShape);
                            if ((tmpSwitchVar14 == $"{widow_calls.WindowTypes.StaticCircle}"))
                            {
                                TempJI.SPO = 0.0f;
                                TempJI.SPOx = TempJI.SPO;
                            }
                        }
                    }
                    else if ((tmpSwitchVar10 == $"{HubType.None}"))
                    {
                        // HubType.None, which the Closed Hub answer maps to, switches the spokes
                        // to array joinery with a fixed APO and APOx. SPO and SPOx are not set on
                        // this path unless the three-spoke case below applies, so they keep their
                        // earlier values.
                        TempJI.SpokeJoinery = SpokeJoinery.Array;
                        TempJI.APO = (float)0.140625;
                        TempJI.APOx = (float)0.140625;

                        string tmpSwitchVar15 = Convert.ToString(HBShape);
                        // Only the StaticDual shape gets the extra checks; the other shapes in
                        // this group keep just the array settings.
                        if ((tmpSwitchVar15 == $"{widow_calls.WindowTypes.StaticDual}"))
                        {
                            string tmpSwitchVar16 = Convert.ToString(iNumSpokes);
                            if ((tmpSwitchVar16 == "3") | (tmpSwitchVar16 == "5"))
                            {
                                float tmpSwitchVar17 = lBarThickness;
                                // Exact float equality: only a bar thickness stored as the same
                                // float as the 0.625f literal matches.
                                if ((tmpSwitchVar17 == 0.625f))
                                {
                                    // Bar colour comes from the window's question groups. If the
                                    // question or answer is missing, sBarColor stays empty, no
                                    // colour matches, and ClosedHubType is left as it was.
                                    // Matching on the backend names is case-sensitive.
                                    oQuestion = window.QuestionGroups.FindQuestion("Grids in Airspace Bar Color");
                                    if ((oQuestion != null) && (oQuestion.CurrentAnswer != null))
                                        sBarColor = oQuestion.CurrentAnswer.BackendName;
                                    string tmpSwitchVar18 = sBarColor;
                                    if ((string.Compare(tmpSwitchVar18, "White", false) == 0) | (string.Compare(tmpSwitchVar18, "Beige", false) == 0) | (string.Compare(tmpSwitchVar18, "Sand", false) == 0) | (string.Compare(tmpSwitchVar18, "Rustic", false) == 0))
                                    {
                                        TempJI.ClosedHubType = ClosedHubTypes.Connector;
                                    }
                                }
                            }

                            // A three-spoke StaticDual with a 0.709 or 0.984 bar goes back to
                            // StandardSpoke joinery and takes the DLO-based SPO, without a facing
                            // override. This cannot overlap the connector case above because it
                            // needs a different bar thickness. The APO values set above remain.
                            string tmpSwitchVar19 = Convert.ToString(iNumSpokes);
                            if ((tmpSwitchVar19 == "3"))
                            {
                                float tmpSwitchVar20 = lBarThickness;
                                if ((tmpSwitchVar20 == 0.709f) | (tmpSwitchVar20 == 0.984f))
                                {
                                    TempJI.SpokeJoinery = SpokeJoinery.StandardSpoke;
                                    TempJI.SPO = (float)(DLO_Y - window.StartY - rpo);
                                    TempJI.SPOx = TempJI.SPO;
                                }
                            }
                        }
                    }
                    else
                    {
                        // Other hub types take the DLO value, then the facing override.
                        // StaticCircle is checked both before and after the facing test because a
                        // Bottom or Top facing would otherwise replace the 0.
                        TempJI.SPO = (float)(DLO_Y - window.StartY - rpo);
                        string tmpSwitchVar21 = Convert.ToString(oGlass.GlassShape);
                        if ((tmpSwitchVar21 == $"{widow_calls.WindowTypes.StaticCircle}"))
                        {
                            TempJI.SPO = (float)0.0;
                        }

                        TempJI.SPOx = TempJI.SPO;
                        string tmpSwitchVar22 = Convert.ToString(oGlass.GlassFacing);
                        if ((tmpSwitchVar22 == $"{FacingTypes.Bottom}"))
                        {
                            TempJI.SPO = (float)(window.Width - (GlassX + GlassWidth));
                            TempJI.SPOx = TempJI.SPO;
                        }
                        else if ((tmpSwitchVar22 == $"{FacingTypes.Top}"))
                        {
                            TempJI.SPO = (float)(GlassX - window.StartX);
                            TempJI.SPOx = TempJI.SPO;
                        }

                        string tmpSwitchVar23 = Convert.ToString(oGlass.GlassShape);
                        if ((tmpSwitchVar23 == $"{widow_calls.WindowTypes.StaticCircle}"))
                        {
                            TempJI.SPO = (float)0.0;
                            TempJI.SPOx = TempJI.SPO;
                        }
                    }

                    // Same radius rule as GAI 5, applied to every hub type in this group.
                    TempJI.Radius_Center_Point_Offset = (float)(DLO_Y - window.StartY - rpo);
                    TempJI.Radius_Center_Point_Offset_Y = TempJI.Radius_Center_Point_Offset;
                    string tmpSwitchVar24 = Convert.ToString(oGlass.GlassFacing);
                    if ((tmpSwitchVar24 == $"{FacingTypes.Bottom}"))
                    {
                        TempJI.Radius_Center_Point_Offset = (float)(window.Width - (GlassX + GlassWidth));
                        TempJI.Radius_Center_Point_Offset_Y = TempJI.Radius_Center_Point_Offset;
                    }
                    else if ((tmpSwitchVar24 == $"{FacingTypes.Top}"))
                    {
                        TempJI.Radius_Center_Point_Offset = (float)(GlassX - window.StartX);
                        TempJI.Radius_Center_Point_Offset_Y = TempJI.Radius_Center_Point_Offset;
                    }
                }
                else if ((tmpSwitchVar9 == $"{widow_calls.WindowTypes.StaticRound}") | (tmpSwitchVar9 == $"{widow_calls.WindowTypes.StaticEllipse}") | (tmpSwitchVar9 == $"{widow_calls.WindowTypes.Tee}") | (tmpSwitchVar9 == $"{widow_calls.WindowTypes.LightspeedCircle}") | (tmpSwitchVar9 == $"{widow_calls.WindowTypes.StaticCircle}") | (tmpSwitchVar9 == $"{widow_calls.WindowTypes.StaticOctagon}") | (tmpSwitchVar9 == $"{widow_calls.WindowTypes.StaticLightSpeedCircle}"))
                {
                    // Second shape group under GAI 10: SPO comes from half the bar thickness
                    // instead of the DLO, and for a solid hub it also depends on the spacer flag.
                    string tmpSwitchVar25 = Convert.ToString(tempHubType);
                    if ((tmpSwitchVar25 == $"{HubType.SolidHub}"))
                    {
                        // Internal spacers take 0.25 off: a 0.984 bar gives 0.242 with spacers and
                        // 0.492 without. SPOx is not touched here.
                        if (useInternalSpacers)
                        {
                            TempJI.SPO = (float)(lBarThickness / 2.0f - 0.25);
                        }
                        else
                        {
                            TempJI.SPO = (float)(lBarThickness / 2.0f);
                        }
                    }
                    else if ((tmpSwitchVar25 == $"{HubType.None}"))
                    {
                        // Same array setup as in the first group, but here the connector test
                        // applies to every shape in this group, not only to StaticDual.
                        TempJI.SpokeJoinery = SpokeJoinery.Array;
                        TempJI.APO = (float)0.140625;
                        TempJI.APOx = (float)0.140625;

                        string tmpSwitchVar26 = Convert.ToString(iNumSpokes);
                        if ((tmpSwitchVar26 == "3") | (tmpSwitchVar26 == "5"))
                        {
                            float tmpSwitchVar27 = lBarThickness;
                            if ((tmpSwitchVar27 == 0.625f))
                            {
                                oQuestion = window.QuestionGroups.FindQuestion("Grids in Airspace Bar Color");
                                if ((oQuestion != null) && (oQuestion.CurrentAnswer != null))
                                    sBarColor = oQuestion.CurrentAnswer.BackendName;
                                string tmpSwitchVar28 = sBarColor;
                                if ((string.Compare(tmpSwitchVar28, "White", false) == 0) | (string.Compare(tmpSwitchVar28, "Beige", false) == 0) | (string.Compare(tmpSwitchVar28, "Sand", false) == 0) | (string.Compare(tmpSwitchVar28, "Rustic", false) == 0))
                                {
                                    TempJI.ClosedHubType = ClosedHubTypes.Connector;
                                }
                            }
                        }

                        string tmpSwitchVar29 = Convert.ToString(iNumSpokes);
                        if ((tmpSwitchVar29 == "3"))
                        {
                            float tmpSwitchVar30 = lBarThickness;
                            if ((tmpSwitchVar30 == 0.709f) | (tmpSwitchVar30 == 0.984f))
                            {
                                // The spacer flag is reused here and its earlier value is
                                // discarded, so the standard-spoke switch happens only when
                                // SpokeAngleType is already EqualAngle, whatever the Internal
                                // Spacers answer was. StandardSpokeAngles sets the type to
                                // Specified whenever it finds angles, so if it has run with a
                                // result before this method, this branch does not apply.
                                useInternalSpacers = false;
                                var tmpSwitchVar31 = TempJI.SpokeAngleType;
                                if ((tmpSwitchVar31 == SpokeAngleType.EqualAngle))
                                {
                                    useInternalSpacers = true;
                                }

                                if (useInternalSpacers)
                                {
                                    TempJI.SpokeJoinery = SpokeJoinery.StandardSpoke;
                                    TempJI.SPO = (float)(lBarThickness / 2.0f);
                                    TempJI.SPOx = TempJI.SPO;
                                }
                            }
                        }
                    }
                    else
                    {
                        // Any other hub type gets half the bar, with no spacer deduction.
                        TempJI.SPO = (float)(lBarThickness / 2.0f);
                    }

                    // Radius offsets are half the bar here, without the 0.25 that GAI 5 takes off;
                    // as before, facing replaces only the X value.
                    TempJI.Radius_Center_Point_Offset = (float)(lBarThickness / 2.0f);  // if a round open hub
                    TempJI.Radius_Center_Point_Offset_Y = (float)(lBarThickness / 2.0f);  // if a round open hub
                    string tmpSwitchVar32 = Convert.ToString(oGlass.GlassFacing);
                    if ((tmpSwitchVar32 == $"{FacingTypes.Bottom}"))
                    {
                        TempJI.Radius_Center_Point_Offset = (float)(window.Width - (GlassX + GlassWidth));
                    }
                    else if ((tmpSwitchVar32 == $"{FacingTypes.Top}"))
                    {
                        TempJI.Radius_Center_Point_Offset = (float)(GlassX - window.StartX);
                    }
                }
            }
            else if ((tmpSwitchVar1 == "15")) // "FlushBead 089WD100"
            {
                // GAI 15 reads the same Internal Spacers flag as GAI 10 but treats HubType.None
                // like a solid hub instead of switching to array joinery.
                bool useInternalSpacers;
                useInternalSpacers = true;
                oQuestion = Grilleapp.Questions["Internal Spacers"];
                if ((oQuestion != null) && (oQuestion.CurrentAnswer != null))
                {
                    string tmpSwitchVar33 = oQuestion.CurrentAnswer.BackendName;
                    if ((string.Compare(tmpSwitchVar33, "None", false) == 0))
                    {
                        useInternalSpacers = false;
                    }
                }

                string tmpSwitchVar34 = Convert.ToString(HBShape);
                if ((tmpSwitchVar34 == $"{widow_calls.WindowTypes.LightSpeed}") | (tmpSwitchVar34 == $"{widow_calls.WindowTypes.StaticLightSpeed}") | (tmpSwitchVar34 == $"{widow_calls.WindowTypes.StaticDual}") | (tmpSwitchVar34 == $"{widow_calls.WindowTypes.StaticLightSpeedTriple}") | (tmpSwitchVar34 == $"{widow_calls.WindowTypes.LightspeedDual}") | (tmpSwitchVar34 == $"{widow_calls.WindowTypes.StaticDualTriple}") | (tmpSwitchVar34 == $"{widow_calls.WindowTypes.StaticTriple}"))
                {
                    string tmpSwitchVar35 = Convert.ToString(tempHubType);
                    if ((tmpSwitchVar35 == $"{HubType.SolidHub}"))
                    {
                        if (useInternalSpacers)
                        {
                            TempJI.SPO = (float)(DLO_Y - window.StartY - rpo - 0.25);
                            TempJI.SPOx = TempJI.SPO;
                            string tmpSwitchVar36 = Convert.ToString(oGlass.GlassFacing);
                            if ((tmpSwitchVar36 == $"{FacingTypes.Bottom}"))
                            {
                                TempJI.SPO = (float)(window.Width - (GlassX + GlassWidth) - 0.25);
                                TempJI.SPOx = TempJI.SPO;
                            }
                            else if ((tmpSwitchVar36 == $"{FacingTypes.Top}"))
                            {
                                TempJI.SPO = (float)(GlassX - window.StartX - 0.25);
                                TempJI.SPOx = TempJI.SPO;
                            }

                            string tmpSwitchVar37 = Convert.ToString(oGlass.GlassShape);
                            if ((tmpSwitchVar37 == $"{widow_calls.WindowTypes.StaticCircle}"))
                            {
                                TempJI.SPO = (float)(-0.25);
                                TempJI.SPOx = TempJI.SPO;
                            }
                        }
                        else
                        {
                            TempJI.SPO = (float)(DLO_Y - window.StartY - rpo);
                            TempJI.SPOx = TempJI.SPO;
                            string tmpSwitchVar38 = Convert.ToString(oGlass.GlassFacing);
                            if ((tmpSwitchVar38 == $"{FacingTypes.Bottom}"))
                            {
                                TempJI.SPO = (float)(window.Width - (GlassX + GlassWidth));
                                TempJI.SPOx = TempJI.SPO;
                            }
                            else if ((tmpSwitchVar38 == $"{FacingTypes.Top}"))
                            {
                                TempJI.SPO = GlassX - window.StartX;
                                TempJI.SPOx = TempJI.SPO;
                            }

                            string tmpSwitchVar39 = Convert.ToString(oGlass.GlassShape);
                            if ((tmpSwitchVar39 == $"{widow_calls.WindowTypes.StaticCircle}"))
                            {
                                TempJI.SPO = (float)0.0;
                                TempJI.SPOx = TempJI.SPO;
                            }
                        }
                    }
                    else if ((tmpSwitchVar35 == $"{HubType.None}"))
                    {
                        // HubType.None with spacers uses exactly the solid hub with-spacers rule:
                        // 0.25 less than the DLO or facing value, and -0.25 for StaticCircle
                        // glass.
                        if (useInternalSpacers)
                        {
                            TempJI.SPO = (float)(DLO_Y - window.StartY - rpo - 0.25);
                            TempJI.SPOx = TempJI.SPO;
                            string tmpSwitchVar40 = Convert.ToString(oGlass.GlassFacing);
                            if ((tmpSwitchVar40 == $"{FacingTypes.Bottom}"))
                            {
                                TempJI.SPO = (float)(window.Width - (GlassX + GlassWidth) - 0.25);
                                TempJI.SPOx = TempJI.SPO;
                            }
                            else if ((tmpSwitchVar40 == $"{FacingTypes.Top}"))
                            {
                                TempJI.SPO = (float)(GlassX - window.StartX - 0.25);
                                TempJI.SPOx = TempJI.SPO;
                            }

                            string tmpSwitchVar41 = Convert.ToString(oGlass.GlassShape);
                            if ((tmpSwitchVar41 == $"{widow_calls.WindowTypes.StaticCircle}"))
                            {
                                TempJI.SPO = (float)(-0.25);
                                TempJI.SPOx = TempJI.SPO;
                            }
                        }
                        else
                        {
                            // Unlike the solid hub branch, HubType.None without spacers has no
                            // facing override: Bottom and Top glass keep the DLO-based value, and
                            // StaticCircle glass gets 0.
                            TempJI.SPO = (float)(DLO_Y - window.StartY - rpo);
                            TempJI.SPOx = TempJI.SPO;
                            string tmpSwitchVar42 = Convert.ToString(oGlass.GlassShape);
                            if ((tmpSwitchVar42 == $"{widow_calls.WindowTypes.StaticCircle}"))
                            {
                                TempJI.SPO = (float)0.0;
                                TempJI.SPOx = TempJI.SPO;
                            }
                        }
                    }
                    else
                    {
                        // Other hub types take the DLO value, then the facing override, then 0 for
                        // StaticCircle glass.
                        TempJI.SPO = (float)(DLO_Y - window.StartY - rpo);
                        TempJI.SPOx = TempJI.SPO;
                        string tmpSwitchVar43 = Convert.ToString(oGlass.GlassFacing);
                        if ((tmpSwitchVar43 == $"{FacingTypes.Bottom}"))
                        {
                            TempJI.SPO = (float)(window.Width - (GlassX + GlassWidth));
                            TempJI.SPOx = TempJI.SPO;
                        }
                        else if ((tmpSwitchVar43 == $"{FacingTypes.Top}"))
                        {
                            TempJI.SPO = (float)(GlassX - window.StartX);
                            TempJI.SPOx = TempJI.SPO;
                        }

                        string tmpSwitchVar44 = Convert.ToString(oGlass.GlassShape);
                        if ((tmpSwitchVar44 == $"{widow_calls.WindowTypes.StaticCircle}"))
                        {
                            TempJI.SPO = (float)0.0;
                            TempJI.SPOx = TempJI.SPO;
                        }
                    }

                    // Radius offsets follow the same DLO-then-facing rule for every hub type, with
                    // Y kept equal.
                    TempJI.Radius_Center_Point_Offset = (float)(DLO_Y - window.StartY - rpo);
                    TempJI.Radius_Center_Point_Offset_Y = TempJI.Radius_Center_Point_Offset;
                    string tmpSwitchVar45 = Convert.ToString(oGlass.GlassFacing);
                    if ((tmpSwitchVar45 == $"{FacingTypes.Bottom}"))
                    {
                        TempJI.Radius_Center_Point_Offset = (float)(window.Width - (GlassX + GlassWidth));
                        TempJI.Radius_Center_Point_Offset_Y = TempJI.Radius_Center_Point_Offset;
                    }
                    else if ((tmpSwitchVar45 == $"{FacingTypes.Top}"))
                    {
                        TempJI.Radius_Center_Point_Offset = (float)(GlassX - window.StartX);
                        TempJI.Radius_Center_Point_Offset_Y = TempJI.Radius_Center_Point_Offset;
                    }
                }
                else if ((tmpSwitchVar34 == $"{widow_calls.WindowTypes.StaticRound}") | (tmpSwitchVar34 == $"{widow_calls.WindowTypes.StaticEllipse}") | (tmpSwitchVar34 == $"{widow_calls.WindowTypes.Tee}") | (tmpSwitchVar34 == $"{widow_calls.WindowTypes.LightspeedCircle}") | (tmpSwitchVar34 == $"{widow_calls.WindowTypes.StaticCircle}") | (tmpSwitchVar34 == $"{widow_calls.WindowTypes.StaticOctagon}") | (tmpSwitchVar34 == $"{widow_calls.WindowTypes.StaticLightSpeedCircle}"))
                {
                    // In this GAI, SolidHub and None share one rule: half the bar, less 0.25 with
                    // internal spacers. SPOx is not set anywhere in this group.
                    string tmpSwitchVar46 = Convert.ToString(tempHubType);
                    if ((tmpSwitchVar46 == $"{HubType.SolidHub}"))
                    {
                        if (useInternalSpacers)
                        {
                            TempJI.SPO = (float)(lBarThickness / 2.0f - 0.25);
                        }
                        else
                        {
                            TempJI.SPO = (float)(lBarThickness / 2.0f);
                        }
                    }
                    else if ((tmpSwitchVar46 == $"{HubType.None}"))
                    {
                        if (useInternalSpacers)
                        {
                            TempJI.SPO = (float)(lBarThickness / 2.0f - 0.25);
                        }
                        else
                        {
                            TempJI.SPO = (float)(lBarThickness / 2.0f);
                        }
                    }
                    else
                    {
                        // Other hub types get half the bar.
                        TempJI.SPO = (float)(lBarThickness / 2.0f);
                    }

                    // Radius offsets are half the bar, and facing replaces only the X value.
                    TempJI.Radius_Center_Point_Offset = (float)(lBarThickness / 2.0f);  // if a round open hub
                    TempJI.Radius_Center_Point_Offset_Y = (float)(lBarThickness / 2.0f);  // if a round open hub
                    string tmpSwitchVar47 = Convert.ToString(oGlass.GlassFacing);
                    if ((tmpSwitchVar47 == $"{FacingTypes.Bottom}"))
                    {
                        TempJI.Radius_Center_Point_Offset = (float)(window.Width - (GlassX + GlassWidth));
                    }
                    else if ((tmpSwitchVar47 == $"{FacingTypes.Top}"))
                    {
                        TempJI.Radius_Center_Point_Offset = (float)(GlassX - window.StartX);
                    }
                }
            }
            else if ((tmpSwitchVar1 == "20")) // MCD
            {
                // GAI 20 ignores the hub type and the internal spacers; only the shape group
                // matters.
                string tmpSwitchVar48 = Convert.ToString(HBShape);
                if ((tmpSwitchVar48 == $"{widow_calls.WindowTypes.LightSpeed}") | (tmpSwitchVar48 == $"{widow_calls.WindowTypes.StaticLightSpeed}") | (tmpSwitchVar48 == $"{widow_calls.WindowTypes.StaticDual}") | (tmpSwitchVar48 == $"{widow_calls.WindowTypes.StaticLightSpeedTriple}") | (tmpSwitchVar48 == $"{widow_calls.WindowTypes.LightspeedDual}") | (tmpSwitchVar48 == $"{widow_calls.WindowTypes.StaticDualTriple}") | (tmpSwitchVar48 == $"{widow_calls.WindowTypes.StaticTriple}"))
                {
                    // In the first group, for every hub type: DLO value, then the facing override,
                    // then 0 for StaticCircle glass.
                    TempJI.SPO = (float)(DLO_Y - window.StartY - rpo);
                    TempJI.SPOx = TempJI.SPO;
                    string tmpSwitchVar50 = Convert.ToString(oGlass.GlassFacing);
                    if ((tmpSwitchVar50 == $"{FacingTypes.Bottom}"))
                    {
                        TempJI.SPO = (float)(window.Width - (GlassX + GlassWidth));
                        TempJI.SPOx = TempJI.SPO;
                    }
                    else if ((tmpSwitchVar50 == $"{FacingTypes.Top}"))
                    {
                        TempJI.SPO = (float)(GlassX - window.StartX);
                        TempJI.SPOx = TempJI.SPO;
                    }

                    string tmpSwitchVar51 = Convert.ToString(oGlass.GlassShape);
                    if ((tmpSwitchVar51 == $"{widow_calls.WindowTypes.StaticCircle}"))
                    {
                        TempJI.SPO = (float)0.0;
                        TempJI.SPOx = TempJI.SPO;
                    }

                    // In the first group of this GAI, a Bottom or Top facing updates only the X
                    // radius offset; Radius_Center_Point_Offset_Y keeps the DLO value, while the
                    // GAI 5, 10 and 15 first-group branches update both.
                    TempJI.Radius_Center_Point_Offset = (float)(DLO_Y - window.StartY - rpo);
                    TempJI.Radius_Center_Point_Offset_Y = TempJI.Radius_Center_Point_Offset;
                    string tmpSwitchVar52 = Convert.ToString(oGlass.GlassFacing);
                    if ((tmpSwitchVar52 == $"{FacingTypes.Bottom}"))
                    {
                        TempJI.Radius_Center_Point_Offset = (float)(window.Width - (GlassX + GlassWidth));
                    }
                    else if ((tmpSwitchVar52 == $"{FacingTypes.Top}"))
                    {
                        TempJI.Radius_Center_Point_Offset = GlassX - window.StartX;
                    }
                }
                else if ((tmpSwitchVar48 == $"{widow_calls.WindowTypes.StaticRound}") | (tmpSwitchVar48 == $"{widow_calls.WindowTypes.StaticEllipse}") | (tmpSwitchVar48 == $"{widow_calls.WindowTypes.Tee}") | (tmpSwitchVar48 == $"{widow_calls.WindowTypes.LightspeedCircle}") | (tmpSwitchVar48 == $"{widow_calls.WindowTypes.StaticCircle}") | (tmpSwitchVar48 == $"{widow_calls.WindowTypes.StaticOctagon}") | (tmpSwitchVar48 == $"{widow_calls.WindowTypes.StaticLightSpeedCircle}"))
                {
                    // The second group sets only the radius offsets; SPO and SPOx keep their
                    // values from before the call.
                    TempJI.Radius_Center_Point_Offset = (float)(lBarThickness / 2.0f);  // if a round open hub
                    TempJI.Radius_Center_Point_Offset_Y = (float)(lBarThickness / 2.0f);  // if a round open hub
                    string tmpSwitchVar61 = Convert.ToString(oGlass.GlassFacing);
                    if ((tmpSwitchVar61 == $"{FacingTypes.Bottom}"))
                    {
                        TempJI.Radius_Center_Point_Offset = (float)(window.Width - (GlassX + GlassWidth));
                    }
                    else if ((tmpSwitchVar61 == $"{FacingTypes.Top}"))
                    {
                        TempJI.Radius_Center_Point_Offset = (float)(GlassX - window.StartX);
                    }
                }
            }

            // Runs for every GAI value, including unmatched ones. For the Tee, StaticCircle and
            // LightspeedCircle shapes, LightSpeedWidthOffset is taken off whatever SPOx holds at
            // this point, which may be a value from before this call if no branch above assigned
            // SPOx. Example: SPOx 5 and an offset of 1.5 give 3.5.
            string tmpSwitchVar83 = Convert.ToString(HBShape);
            if ((tmpSwitchVar83 == $"{widow_calls.WindowTypes.Tee}"))
            {
                TempJI.SPOx = TempJI.SPOx - TempJI.LightSpeedWidthOffset;
            }
            else if ((tmpSwitchVar83 == $"{widow_calls.WindowTypes.StaticCircle}"))
            {
                TempJI.SPOx = TempJI.SPOx - TempJI.LightSpeedWidthOffset;
            }
            else if ((tmpSwitchVar83 == $"{widow_calls.WindowTypes.LightspeedCircle}"))
            {
                TempJI.SPOx = TempJI.SPOx - TempJI.LightSpeedWidthOffset;
            }
        }

        // Standard Spoke Angle Type, Lookup values for Base
        private void StandardSpokeAngles(Glass oGlass, AWindow window, ref JoineryInfo TempJI)
        {
            // Fills StaticSpokeAngles from the standard-angles table for the glass's spoke count
            // and FENMERO shape, mirroring each angle as 180 minus its value for a Bottom-facing
            // glass. When at least one angle is found, SpokeAngleType becomes Specified; when none
            // is found, StaticSpokeAngles becomes an empty array and SpokeAngleType is left as it
            // was.
            List<double> EA;
            int iNumSpokes = default;
            string sSpokeType;
            widow_calls.WindowTypes sWindowType;

            sWindowType = GetFENMEROGlassShape( oGlass,  window);
            EA = new List<double>();
            Question oQuestion = oGlass.Questions["Number of Spokes"];
            if ((oQuestion != null) && (oQuestion.CurrentAnswer != null))
                iNumSpokes = (int)Math.Round((double)oQuestion.CurrentAnswer.FloatValue);
            // Octagon glass looks up angles by its own glass shape rather than the FENMERO shape.
            if (Convert.ToString(oGlass.GlassShape) == $"{widow_calls.WindowTypes.StaticOctagon}")
            {
                sWindowType = oGlass.GlassShape;
            }

            // The lookup returns the angles as one "::"-separated string, for example
            // "40::90::140", or an empty string when it finds nothing.
            sSpokeType = LookupStandardSpokeAngles(iNumSpokes, window,  oGlass, sWindowType);
            if (Strings.Len(sSpokeType) > 0)
            {
                // Empty or non-numeric parts are skipped, so "40::x::140" yields two angles.
                // IsNumeric and ToSingle follow Visual Basic conversion rules.
                foreach (string EAVal in Strings.Split(sSpokeType, "::"))
                {
                    if (Strings.Len(EAVal) > 0 && Information.IsNumeric(EAVal))
                    {
                        float SingleVal = Conversions.ToSingle(EAVal);
                        // For a Bottom facing, "40::90::140" becomes 140, 90, 40, in that order.
                        if (Convert.ToString(oGlass.GlassFacing) == $"{FacingTypes.Bottom}")
                        {
                            // bottom, so do conversion to inversed values
                            SingleVal = 180 - SingleVal;
                        }

                        EA.Add(SingleVal);
                    }
                }
            }

            // The final array holds exactly the parsed angles, one per numeric part, so its length
            // can differ from the spoke count when the table entry has a different number of
            // values.
            TempJI.StaticSpokeAngles = new double[iNumSpokes + 1];
            TempJI.StaticSpokeAngles = EA.ToArray();
            if (TempJI.StaticSpokeAngles.Length > 0)
            {
                TempJI.SpokeAngleType = SpokeAngleType.Specified;
            }
        }

        // returns array of spoke angles
        private string LookupStandardSpokeAngles(int NumSpokes, AWindow Currentwindow, Glass CurrentGlass, WindowTypes oGlassShape)
        {
            // Fetches the standard spoke angle string through window.DataAccess.LookupAttribute
            // using three keys and a delimiter argument, then applies one wide-glass override. The
            // result is either a "::"-separated angle list or an empty string.
            string sSpokeType;
            string sLookupCriteria1, sLookupCriteria2, sLookupCriteria3;
            string Delimiter = "251";
            sLookupCriteria1 = "StandardSpokeAngles";
            // The keys are the fixed table name, the spoke count with a " Spokes" suffix (3 gives
            // "3 Spokes"), and the shape enum's name, such as StaticDual.
            sLookupCriteria2 = Conversions.ToString(NumSpokes) + " Spokes";
            sLookupCriteria3 = oGlassShape.ToString();
            sSpokeType = "";
            if (Currentwindow != null) sSpokeType = window.DataAccess.LookupAttribute(sLookupCriteria1, sLookupCriteria2, sLookupCriteria3, Delimiter);

            // For a StaticDual window whose glass is at least 44.3125 wide, the exact angle string
            // "40::90::140" is widened to "45::90::135"; any other string, even one differing only
            // by spaces, is left as is. A glass 44.3125 wide qualifies, one 44.3 wide does not.
            if ((Currentwindow.Shape == widow_calls.WindowTypes.StaticDual) & (CurrentGlass.Width >= (double)(44.3125f)) & (string.Compare(sSpokeType, "40::90::140", false) == 0))
            {
                sSpokeType = "45::90::135";
            }

            // Strings.Len treats a null string as length 0, so a null lookup result is returned as
            // an empty string.
            if (Strings.Len(sSpokeType) > 0)
            {
                return sSpokeType;
            }
            else
            {
                return "";
            }
        }

        private void SetSolidHubSettings(Glass oGlass, ref JoineryInfo TempJI)
        {
            // Fills the solid hub part of TempJI: whether a solid hub is valid for this GAI, its
            // size and radius by FENMERO shape, and its offsets from the DO. Each shape branch
            // writes only the settings it names; for a shape in none of the groups, the size and
            // radius keep the values TempJI already had.
            Question oQuestion;
            widow_calls.WindowTypes sWindowType = default;

            // With a null glass, the shape stays at its default enum value.
            if (oGlass != null)
            {
                sWindowType = GetFENMEROGlassShape( oGlass,  window);
            }

            // The offset is reset to 0 on every call, so only the round and circle shapes below
            // give it a computed value, and the GAI 5 step then adjusts from there.
            TempJI.SolidhubSettings.SolidHubOffsetFromDO = (float)0.0;
            string sGAI;
            sGAI = Conversions.ToString(Grilleapp.GAI);
            string tmpSwitchVar84 = sGAI;
            if ((tmpSwitchVar84 == "10")) // FlushBead DIN 089WD900
            {
                // Under GAI 10 a solid hub is valid only when the series name contains one of the
                // two listed series and the bar size backend value is exactly one of the two
                // listed sizes; any other combination marks it invalid. For example, a matching
                // series with a third bar size fails. Every other GAI leaves it valid.
                TempJI.SolidhubSettings.SolidHubValid = true;
                string sBarSize;
                string sBarSizeDefault = "";
                sBarSize = GetQuestionCurrentBackEndValue( Grilleapp.Questions["Bar Size"], true, ref sBarSizeDefault);

                string tmpSwitchVar85 = Convert.ToString(Grilleapp.GAI);
                if ((tmpSwitchVar85 == "10"))
                {
                    if (!((window.SeriesName.Contains("Latitude") | window.SeriesName.Contains("Windquest")) & ((string.Compare(sBarSize, "5/8\" Flat", false) == 0) | (string.Compare(sBarSize, "3/4\" Profile", false) == 0))))
                    {
                        TempJI.SolidhubSettings.SolidHubValid = false;
                    }
                }
            }
            else
            {
                TempJI.SolidhubSettings.SolidHubValid = true;
            }

            string tmpSwitchVar86 = Convert.ToString(Grilleapp.GAI);
            // GAI 15 marks the hub as having no internal solid hub; this method never sets the
            // flag back to false for other GAI values.
            if ((tmpSwitchVar86 == "15"))
            {
                TempJI.SolidhubSettings.NoInternalSolidHub = true;
            }

            string tmpSwitchVar87 = Convert.ToString(sWindowType);
            // StaticDual, StaticLightSpeed, StaticOctagon, Tee and StaticHexagon get only a
            // radius: a fixed 1.5 under GAI 10, otherwise a value chosen by window width.
            if ((tmpSwitchVar87 == $"{widow_calls.WindowTypes.StaticDual}") | (tmpSwitchVar87 == $"{widow_calls.WindowTypes.StaticLightSpeed}") | (tmpSwitchVar87 == $"{widow_calls.WindowTypes.StaticOctagon}") | (tmpSwitchVar87 == $"{widow_calls.WindowTypes.Tee}") | (tmpSwitchVar87 == $"{widow_calls.WindowTypes.StaticHexagon}"))
            {
                if (Conversions.ToDouble(sGAI) == 10)
                {
                    TempJI.SolidhubSettings.SolidHubRadius = 1.5f;
                }
                else
                {
                    // Width tiers are checked in order: below 24 gives 2.0, below 90 gives 3.0,
                    // anything else 4.5. A window 36 wide gets 3.0; one exactly 90 wide gets 4.5.
                    switch (window.Width)
                    {
                        case var case1 when case1 < 24:
                            {
                                TempJI.SolidhubSettings.SolidHubRadius = 2.0f;
                                break;
                            }

                        case var case2 when case2 < 90:
                            {
                                TempJI.SolidhubSettings.SolidHubRadius = 3.0f;
                                break;
                            }

                        default:
                            {
                                TempJI.SolidhubSettings.SolidHubRadius = 4.5f;
                                break;
                            }
                    }
                }
            }
            else if ((tmpSwitchVar87 == $"{widow_calls.WindowTypes.StaticRound}") | (tmpSwitchVar87 == $"{widow_calls.WindowTypes.StaticDualTriple}"))
            {
                TempJI.SolidhubSettings.SolidHubHeight = 3f;
                TempJI.SolidhubSettings.SolidHubWidth = 10.0f;
                TempJI.SolidhubSettings.SolidHubRadius = 5.6666665f;
                // The offset is the distance from the circle centre to a chord as wide as the hub:
                // sqrt(r² - (w/2)²) = sqrt(32.11 - 25) ≈ 2.667 for radius 5.667 and width 10.
                TempJI.SolidhubSettings.SolidHubOffsetFromDO = (float)Math.Sqrt(Math.Pow((double)TempJI.SolidhubSettings.SolidHubRadius, 2d) - Math.Pow((double)(TempJI.SolidhubSettings.SolidHubWidth / 2f), 2d));
            }
            else if ((tmpSwitchVar87 == $"{widow_calls.WindowTypes.StaticCircle}") | (tmpSwitchVar87 == $"{widow_calls.WindowTypes.StaticLightSpeedTriple}"))
            {
                TempJI.SolidhubSettings.SolidHubHeight = 3f;
                TempJI.SolidhubSettings.SolidHubWidth = 5.0f;
                TempJI.SolidhubSettings.SolidHubRadius = 5.6666665f;
                // Here the full width is squared rather than half of it; with width 5 that is
                // still 25, so the offset again comes to about 2.667.
                TempJI.SolidhubSettings.SolidHubOffsetFromDO = (float)Math.Sqrt(Math.Pow((double)TempJI.SolidhubSettings.SolidHubRadius, 2d) - Math.Pow((double)TempJI.SolidhubSettings.SolidHubWidth, 2d));
            }
            else if ((tmpSwitchVar87 == $"{widow_calls.WindowTypes.LightspeedDual}") | (tmpSwitchVar87 == $"{widow_calls.WindowTypes.StaticEllipse}"))
            {
                // For the elliptical hub, width, height and the two radii are set, but
                // SolidHubRadius and the offset are not, so the offset stays 0 from the reset
                // above.
                TempJI.SolidhubSettings.SolidHubWidth = 10.0f;
                TempJI.SolidhubSettings.SolidHubHeight = (float)2.515625;
                TempJI.SolidhubSettings.SolidHubMnrRadius = 1.5f;
                TempJI.SolidhubSettings.SolidHubMjrRadius = 8.0f;
                TempJI.SolidhubSettings.SolidHubType = SolidHubTypes.Elliptical;
            }
            else if ((tmpSwitchVar87 == $"{widow_calls.WindowTypes.StaticRoundEqual}"))
            {
                // StaticRoundEqual only marks multi-radius as valid and sets height and width; the
                // radius is left untouched and the offset stays 0.
                TempJI.SolidhubSettings.MultiRadiusValid = true;
                TempJI.SolidhubSettings.SolidHubHeight = 6.0f;
                TempJI.SolidhubSettings.SolidHubWidth = 3.0f;
            }

            // GAI 5 only: the offsets are pulled in by the surround values already stored in
            // TempJI.SurroundSettings, so those must be computed before this call.
            switch (Grilleapp.GAI)
            {
                case 5: // CSS Option1 - 089WD600
                    {
                        oQuestion = oGlass.Questions["Lower Rectangle Pattern"];
                        // InStr with Text comparison is a case-insensitive substring test, so any
                        // backend name containing "no", such as "None", counts. Example: an offset
                        // of 2.667 and a sill offset of 0.5 give 2.167.
                        if ((oQuestion != null) && (oQuestion.CurrentAnswer != null) && (Strings.InStr(oQuestion.CurrentAnswer.BackendName, "No", Microsoft.VisualBasic.CompareMethod.Text) > 0))
                        {
                            TempJI.SolidhubSettings.SolidHubOffsetFromDO = (TempJI.SolidhubSettings.SolidHubOffsetFromDO + -TempJI.SurroundSettings.SurroundSillOffsetfromDLO);
                        }

                        // For a Bottom or Top facing, the X offset is reduced by the side surround
                        // offset. This method never resets the X offset, so it is reduced from
                        // whatever value it already held.
                        if (oGlass.GlassFacing == FacingTypes.Bottom | oGlass.GlassFacing == FacingTypes.Top)
                        {
                            TempJI.SolidhubSettings.SolidHubXOffsetFromDO = (TempJI.SolidhubSettings.SolidHubXOffsetFromDO + -TempJI.SurroundSettings.SurroundSideOffsetfromDLO);
                        }

                        break;
                    }
            }

            // Set on every path through the method, whatever the GAI or shape.
            TempJI.SolidhubSettings.SolidHubEqualDO = true;
        }

        private void StandardHubSettings(ref JoineryInfo TempJI, Glass oGlass, AWindow window)
        {
            // Builds a fresh HubSettings and lets UseStandardHub decide and fill it by reference.
            // Only when that returns true are the settings copied into TempJI, after which the
            // division calculations receive the same TempJI and HubSettings. When it returns
            // false, this method leaves TempJI unchanged.
            HubSettings oHubSettings = default;
            // Used for Hub Division Options
            oHubSettings = new HubSettings();
            if (UseStandardHub( oGlass,  window, ref oHubSettings, false))
            {
                SetStandardHubSettings( ref TempJI, ref  oHubSettings, null);
                StandardHubDivisionCalculations( ref  TempJI, ref oHubSettings);
            }
        }
    }
}
