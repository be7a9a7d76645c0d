namespace WeltaRia.CommonQAManagement
{
    public partial class Interrogator2Q
    {
        /// <summary>
        /// Brings the group's mulled groups (the structures its common objects and mull questions
        /// stand on) up to date with its window sets, as a serialization that regroups does.
        /// </summary>
        public static void UpdateLegacyCommonStructures(AWindowGroup WindowGroup, bool LookAtWrapUnitSeparately = false, bool RecalculateGrouping = true)
        {
            if (RecalculateGrouping)
                WindowGroup.CalcMullWindowGroups(LookAtWrapUnitSeparately);
        }
    }
}
