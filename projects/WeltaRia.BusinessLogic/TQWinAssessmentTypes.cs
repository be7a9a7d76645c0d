/*
 * Names which assessment configuration a conversion loads, with values counted up from zero.
 */
namespace WeltaRia.BusinessLogic
{
    /// <summary>
    /// Which assessment configuration a conversion loads (ConvertLIMToWGParams.LoadAssessmentConfiguration).
    /// </summary>
    public enum TQWinAssessmentTypes
    {
        None,
        /// <summary>
        /// Alias of None (0), so NotAnAssessment continues from it as 1, and a switch cannot list
        /// both names.
        /// </summary>
        NONE = None,
        NotAnAssessment,
        ExistingAssessment,
        OnlyConfiguration,
        CurrentAssessmentVersion,
        VCR,
        WINDOW_ON_SALESORDER,
        Configuration,
        UpdatingParadigmBrand,
        Unknown,
        AssessmentNomenclatureType,
        PG,
    }
}
