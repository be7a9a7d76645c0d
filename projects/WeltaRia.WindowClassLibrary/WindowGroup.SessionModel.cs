namespace WeltaRia
{
    public partial class WindowGroup
    {
        /// <summary>Whether no product was placed in the group.</summary>
        public static bool IsWindowGroupEmpty(AWindowGroup windowGroup)
        {
            return windowGroup == null || windowGroup.WindowSets.Count == 0;
        }
    }
}
