namespace WeltaRia.BusinessLogic
{
    /// <summary>
    /// Written from ProductTreeAndImagesControl's calls: which of WeltaRia.UI's own images an image tile shows when the entry's
    /// picture can't be had (None: its own picture was shown).
    /// </summary>
    public enum HardcodedImageType
    {
        None,
        XPMissingImage,
        ComingSoon,
        XPFolder,
    }
}
