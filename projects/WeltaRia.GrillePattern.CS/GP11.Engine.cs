// Written from its callers. GP11 is the customer part of a sunburst pattern whose
// main part is missing: it uses the same structures (JoineryInfo, HubType, SpokeAngleType,
// SpokeJoinery) and calls the same joinery dimension members as GP10, whose main part holds
// them. GP11 takes GP10's structures and hands its calls on to GP10's members.
global using JoineryInfo = WeltaRia.GrillePattern.GP10.JoineryInfo;
global using HubType = WeltaRia.GrillePattern.GP10.HubType;
global using SpokeAngleType = WeltaRia.GrillePattern.GP10.SpokeAngleType;
global using SpokeJoinery = WeltaRia.GrillePattern.GP10.SpokeJoinery;

namespace WeltaRia.GrillePattern
{
    public partial class GP11
    {
        /// <summary>The pattern's joinery for a glass: the pattern's own GetJoineryType rules (GP11's).</summary>
        public JoineryInfo GetJoineryTypeForPattern(Glass oGlass)
        {
            return GetJoineryType(oGlass);
        }

        /// <summary>The standard spoke angles of the glass's shape and spoke count (GP10's).</summary>
        private void StandardSpokeAngles(Glass oGlass, AWindow window, ref JoineryInfo TempJI)
        {
            GP10.StandardSpokeAngles(this, oGlass, ref TempJI);
        }

        /// <summary>The radius and spoke offsets of the glass by grille application and shape (GP10's).</summary>
        private void SetRadiusSpokeSettings(ref JoineryInfo TempJI, Glass oGlass, AWindow window)
        {
            GP10.SetRadiusSpokeSettings(this, ref TempJI, oGlass);
        }

        /// <summary>Gives the question its first acceptable visible answer where its own is not (GrillePatternHelperFunctions).</summary>
        private void ValidateCurrentAnswer(Question oQ)
        {
            GrillePatternHelperFunctions.ValidateCurrentAnswer(oQ);
        }
    }
}
