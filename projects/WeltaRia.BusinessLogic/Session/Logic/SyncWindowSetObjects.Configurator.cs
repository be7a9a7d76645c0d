namespace WeltaRia.BusinessLogic
{
    public static partial class SyncWindowSetObjects
    {
        /// <summary>A window set that replaces another in a transformation keeps its size (its answers are synced before).</summary>
        public static void SyncWindowsetPropertiesForTransformation(AWindowset existing, AWindowset newWindowset)
        {
            newWindowset.Width = existing.Width;
            newWindowset.Height = existing.Height;
        }
    }
}
