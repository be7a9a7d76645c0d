namespace WeltaRia.BusinessLogic
{
    /// <summary>
    /// Carries a window group's own state over to the group that replaces it (a series change or a
    /// transformation); its window sets and mulls are synced on their own.
    /// </summary>
    public static class SyncWindowGroupObject
    {
        /// <summary>The quantity, screens and room comment, and the group's dimensions when they are shown.</summary>
        public static void SyncWindowgroupData(AWindowGroup existing, AWindowGroup newWindowGroup, int lineNumber, bool debug, bool screensRequired,
            bool showWindowGroupDimensions, SynchronizationContext context)
        {
            newWindowGroup.Quantity = existing.Quantity;
            newWindowGroup.ScreensRequired = screensRequired;
            newWindowGroup.CommentRoomField = existing.CommentRoomField;
            if (showWindowGroupDimensions && existing.Dimensions != null && newWindowGroup.Dimensions != null)
            {
                foreach (Dimension source in existing.Dimensions)
                {
                    SyncWindowSetObjects.SyncDimension(newWindowGroup, source, newWindowGroup.Dimensions[source.BackendName]);
                }
            }
        }

        /// <summary>What a transformation keeps besides the answers: the pricing version and markup date the line was priced with.</summary>
        public static void SyncWindowgroupPropertiesForTransformation(AWindowGroup existing, AWindowGroup newWindowGroup)
        {
            newWindowGroup.PricingVersion = existing.PricingVersion;
            newWindowGroup.MarkupDate = existing.MarkupDate;
        }
    }
}
