/*
 * Actions raised by the wizard form's buttons; GrilleWizard ignores Skip.
 */
namespace WeltaRia.Grille
{
	public enum WizardAction
	{
		Next = 0,
		Previous = 1,
		Skip = 2,
		Cancel = 3,
		Align = 4
	}
}
