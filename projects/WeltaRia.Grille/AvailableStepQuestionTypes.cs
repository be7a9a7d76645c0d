/*
 * Names the kinds of question a configurator step can show, from legacy member questions through
 * mull, grille, special-configurator and dimension questions.
 */
namespace WeltaRia
{
    /// <summary>The kinds of question a step shows.</summary>
    public enum AvailableStepQuestionTypes
    {
        LegacyMemberQuestion,
        Mull,
        GraphicalGrille,
        GraphicalGrillePattern,
        GraphicalGrilleWindow,
        SpecialConfigurator,
        SpecialConfiguratorPassage,
        SpecialConfiguratorWindow,
        WindowDimension,
        WindowGroupDimension,
        WindowSetDimension,
        WrappingDimension
    }
}
