namespace WeltaRia.BusinessLogic
{
    public partial class BusinessLogicQandA
    {
        /// <summary>
        /// Brings a group up to date after its answers changed, as the session's update does: its
        /// window sets' windows laid out again when asked, the start Ys, the mulled groups, the
        /// grilles' truncations, the drawing, and the limitations when asked.
        /// </summary>
        public static void RunUpdateTheWorld(AWindowGroup windowGroup, bool lookAtWrapUnitSeparate, bool resetGrilleTruncation, bool runFillWindowsForAllWS, bool calcLimitations)
        {
            if (runFillWindowsForAllWS)
            {
                foreach (AWindowset windowset in windowGroup.WindowSets)
                    windowset.FillWindowsWrap();
            }
            if (!windowGroup.DrawMeUpdatesStartYs)
                windowGroup.CalculateStartYs();
            windowGroup.CalcMullWindowGroups(lookAtWrapUnitSeparate);
            windowGroup.LoadGrillesTruncations(resetGrilleTruncation);
            windowGroup.DrawMe();
            if (calcLimitations)
                windowGroup.CalcAllLimitations(true, false);
        }
    }
}
