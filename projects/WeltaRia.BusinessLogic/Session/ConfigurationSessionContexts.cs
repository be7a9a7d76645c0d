namespace WeltaRia.BusinessLogic
{
    /// <summary>
    /// What a configuration session was started for. Only NewLine and EditLine construct a
    /// session; the subconfigurator contexts are entered through the mulling calls, and the flow
    /// contexts are handed to the configurator's forms. The context is saved with the session's
    /// state as an int.
    /// </summary>
    public enum ConfigurationSessionContexts
    {
        NewLine,
        EditLine,
        ChangeToSimilarProduct,
        BuildFromAssessment,
        SubconfiguratorForSelected,
        SubconfiguratorForMulledUnit,
        SubconfiguratorForMullWindowGroup,
        SubconfiguratorMulling,
        SubconfiguratorAdvancedAddOption,
        ChangeProduct,
        GeneralNewConfigurationFlow,
        GeneralEditConfigurationFlow,
        AssessmentConfigurationFlow,
        /// <summary>The configurator starts a new line's session under this name.</summary>
        Add = NewLine,
        /// <summary>The configurator starts an edit session under this name.</summary>
        Edit = EditLine,
    }
}
