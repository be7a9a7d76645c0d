namespace WeltaRia.BusinessLogic
{
    /// <summary>
    /// Which assessment configuration a conversion loads (ConvertLIMToWGParams.LoadAssessmentConfiguration).
    /// </summary>
    public enum TQWinAssessmentTypes
    {
        None,
    }
}
