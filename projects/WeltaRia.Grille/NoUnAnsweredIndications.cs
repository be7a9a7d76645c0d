/*
 * Behaviour choices numbered 0 to 7; Default implicitly takes zero.
 */
namespace WeltaRia
{
	public enum NoUnAnsweredIndications
	{
		Default,
        ClearQuestionFocus = 1,
        SelectFirstWindowSet=2,
        SelectFirstWrapping=3,
        SelectAllUnits=4,
        DisplayUnitIsCompleteMessage=5,
        DoNothing=6,
        /// <summary>
        /// Implicitly 7, one past DoNothing.
        /// </summary>
        PreventionOfClickArrows,
	}
}
