namespace WeltaRia.PKLibrary
{
    /// <summary>
    /// Forms of the VB library's shared functions that the C# classes call and SharedLibrary does
    /// not declare (it is built below them, in WeltaRia.PKLibrary.vbproj): static extension members,
    /// called as SharedLibrary's own.
    /// </summary>
    public static class SharedLibraryExtensions
    {
        extension(SharedLibrary)
        {
            /// <summary>The tip to tip type of the current answer to the dimensions' "TipToTip Measurement Type".</summary>
            public static TipToTipTypes GetTipToTipType(DimensionList Dimensions)
            {
                Dimension measurementType = Dimensions["TipToTip Measurement Type"];
                return SharedLibrary.GetTipToTipType(measurementType == null ? null : measurementType.CurrentAnswerBackendName);
            }
        }
    }
}
