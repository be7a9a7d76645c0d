/*
 * Lists the outcomes of starting a session from a window set ID: one success and five distinct
 * failure reasons.
 */
namespace WeltaRia.BusinessLogic
{
    /// <summary>The outcome of ConfigurationSession.TryInitiateSessionFromWindowSetID.</summary>
    public enum InitiateSessionFromWindowSetIDResult
    {
        Success,
        InvalidBrand,
        InvalidWindowSet,
        WindowSetNotPresentInProductTree,
        CouldNotSetSpecifiedNumberWide,
        CouldNotAnswerAllLayoutQuestions,
    }
}
