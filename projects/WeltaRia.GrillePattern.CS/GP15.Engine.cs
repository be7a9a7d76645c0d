// Written from its callers. GP15 is the customer part of a sunburst pattern whose
// main part is missing. Its joinery (GetJoineryType) calls the engine's SetRadiusSpokeSettings and
// StandardSpokeAngles, which GP10 holds over GP10's JoineryInfo: GP15's own private JoineryInfo
// shares GP10's spoke joinery, spoke angle type, light-speed offsets and surround settings (GP15's
// SurroundInfo has the fields of GP10's SurroundSettings), so these hand on to GP10's members over
// those fields, converted by name. What GP10's members set beyond them (the spoke origins, static
// spoke angles) has no field in GP15's JoineryInfo. Answer validation hands on to
// GrillePatternHelperFunctions. GetJoineryTypeForPattern gives the engine the pattern's joinery, as
// GP12 does (as an object, GP15's JoineryInfo being private, as SunburstBasePattern's engine takes it).
global using SurroundInfo = WeltaRia.GrillePattern.GP10.SurroundSettings;
using System;

namespace WeltaRia.GrillePattern
{
    public partial class GP15
    {
        /// <summary>The pattern's joinery for a glass: the pattern's own GetJoineryType rules (GP15's).</summary>
        public object GetJoineryTypeForPattern(Glass oGlass)
        {
            return GetJoineryType(oGlass);
        }

        /// <summary>GP10's joinery over the fields GP15's shares with it.</summary>
        private static GP10.JoineryInfo ToGP10(JoineryInfo TempJI)
        {
            GP10.JoineryInfo ji = default;
            ji.SpokeJoinery = (GP10.SpokeJoinery)Enum.Parse(typeof(GP10.SpokeJoinery), TempJI.SpokeJoinery.ToString());
            ji.SpokeAngleType = (GP10.SpokeAngleType)Enum.Parse(typeof(GP10.SpokeAngleType), TempJI.SpokeAngleType.ToString());
            ji.LightSpeedHeightOffset = TempJI.LightSpeedHeightOffset;
            ji.LightSpeedWidthOffset = TempJI.LightSpeedWidthOffset;
            ji.SurroundSettings = TempJI.SurroundSettings;
            return ji;
        }

        /// <summary>GP10's spoke joinery and angle type back into GP15's, where GP15's enums name them.</summary>
        private static void FromGP10(GP10.JoineryInfo ji, ref JoineryInfo TempJI)
        {
            SpokeJoinery spokeJoinery;
            SpokeAngleType spokeAngleType;
            if (Enum.TryParse(ji.SpokeJoinery.ToString(), out spokeJoinery))
                TempJI.SpokeJoinery = spokeJoinery;
            if (Enum.TryParse(ji.SpokeAngleType.ToString(), out spokeAngleType))
                TempJI.SpokeAngleType = spokeAngleType;
        }

        /// <summary>The radius and spoke settings of the glass by grille application and shape (GP10's).</summary>
        private void SetRadiusSpokeSettings(ref JoineryInfo TempJI, Glass oGlass, AWindow window)
        {
            GP10.JoineryInfo ji = ToGP10(TempJI);
            GP10.SetRadiusSpokeSettings(this, ref ji, oGlass);
            FromGP10(ji, ref TempJI);
        }

        /// <summary>The standard spoke angles of the glass's shape and spoke count (GP10's).</summary>
        private void StandardSpokeAngles(Glass oGlass, AWindow window, ref JoineryInfo TempJI)
        {
            GP10.JoineryInfo ji = ToGP10(TempJI);
            GP10.StandardSpokeAngles(this, oGlass, ref ji);
            FromGP10(ji, ref TempJI);
        }

        /// <summary>Gives the question its first acceptable visible answer where its own is not (GrillePatternHelperFunctions).</summary>
        private void ValidateCurrentAnswer(Question oQ)
        {
            GrillePatternHelperFunctions.ValidateCurrentAnswer(oQ);
        }
    }
}
