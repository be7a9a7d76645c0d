namespace WeltaRia
{
    /// <summary>How hard a limitation stops an order: a note, a soft or hard stop, a required answer, or one the program fixes itself.</summary>
    public enum LimitationLevels
    {
        Note,
        Soft,
        Hard,
        Required,
        AutoFix,
        Error,
        SoftWarning,
        DataMessage,
        Informational,
        None,
        HardLimit = Hard,
        Warning = SoftWarning,
        Correction = AutoFix,
    }
}
