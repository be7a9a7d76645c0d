namespace TormeVex
{
    /// <summary>How a translation of a line item's description ended.</summary>
    public enum TranslatorReturnCodes
    {
        Success,
        TranslationImpossible,
        ErrorChanginglanguage,
    }
}
