/*
 * Drives a GrilleForm through the steps of a grille engine. DoGrilles shows the form modally, and
 * OnBtnClick is wired to the form's OnButtonClick. Each click moves the engine forward or back,
 * refreshes the form with the current step and updates the buttons. Finishing or cancelling sets
 * DialogResult and disposes the form, which ends ShowDialog.
 */
using System.Windows.Forms;

namespace WeltaRia.Grille
{
	/// <summary>
	/// Summary description for GrilleWizard.
	/// </summary>
	public class GrilleWizard
	{
		private GrilleForm oForm;
		private AGrilleEngine m_oGE;


		public GrilleWizard(AGrilleEngine oGE)
		{
			m_oGE = oGE;
		}


		public void OnBtnClick(WizardAction oWA)
		{
			switch (oWA)
			{
				case WizardAction.Next:
					if (m_oGE.IsLastStep())
					{
						oForm.DialogResult = DialogResult.OK;
						oForm.Dispose();
					}
					else
					{
						m_oGE.GetNextStep();
						oForm.Update(m_oGE.CurrentStep);
						CheckButtons();
					}
					break;
				case WizardAction.Previous:

					// On the first step Previous does not move; the form is refreshed with the
					// same step.
					if (m_oGE.IsFirstStep())
					{
						CheckButtons();
						
						oForm.Update(m_oGE.CurrentStep);
					}
					else
					{
						m_oGE.GetPreviousStep();
						oForm.Update(m_oGE.CurrentStep);
						CheckButtons();
					}
					break;
				case WizardAction.Cancel:
					oForm.DialogResult = DialogResult.Cancel;
					oForm.Dispose();
					break;
				case WizardAction.Align:
					if (this.DoCustomConnection())
					{
						if (m_oGE.IsLastStep())
						{
							oForm.DialogResult = DialogResult.OK;
							oForm.Dispose();
						}
						else
						{
							m_oGE.GetNextStep();
							oForm.Update(m_oGE.CurrentStep);
							CheckButtons();
						}
					}
					break;
				case WizardAction.Skip:
				default:
					break;
			}

		}

		/// <summary>
		/// Returns true only when the dialog ends with OK, which happens on the last step; with a
		/// null or empty step list no form is shown and false is returned.
		/// </summary>
		public bool DoGrilles(ref AWindowGroup oWG)
		{
			bool bRet = false;
			if (m_oGE.Steps != null && m_oGE.Steps.Count > 0)
			{
				oForm = new GrilleForm();
				oForm.OnButtonClick += new GrilleForm.OnButtonClickHandler(OnBtnClick);
				oForm.Initialize(ref oWG);
				oForm.Update(m_oGE.CurrentStep);

				CheckButtons();

				oForm.ShowDialog();
				if (oForm.DialogResult == DialogResult.OK)
				{
					bRet = true;
				}
			}
			oForm = null;
			return bRet;

		}
		/// <summary>
		/// A one-step engine is both first and last, so it shows a disabled Previous button and a
		/// Finish button.
		/// </summary>
		private void CheckButtons()
		{
			if (m_oGE.IsFirstStep())
				oForm.PreviousButton.Enabled = false;
			else
				oForm.PreviousButton.Enabled = true;
			if (m_oGE.IsLastStep())
				oForm.NextButton.Text = "Finish";
			else
				oForm.NextButton.Text = "Next >>";
		}

		private bool DoCustomConnection()
		{
		
			return false;
		}
	}
}
