using System;
using System.Windows;
using TormeVex.WPF;
using PrineDex;

namespace ObbeLor.ViewModels
{
	/// <summary>
	/// Abstract Class that serves as a base for the different steps in the copy discount (wizard) process.
	/// </summary>
	public abstract class ACopyDiscountViewModelBase : BaseViewModel
	{
		/// <summary>
		/// Backing field for IsCurrentStep; its setter triggers LoadStep.
		/// </summary>
		private bool m_isCurrentStep;

		/// <summary>
		/// Event will get raised anytime the StepChanged method gets called which will
		/// notify the view of the ViewModel so it can update the UI if necessary.
		/// </summary>
		public event EventHandler StepChanged;

		/// <summary>
		/// Trigger the StepChanged event to occur.
		/// </summary>
		private void OnStepChanged()
		{
			// Copying to a local first means a handler removed on another thread between the check
			// and the call cannot cause a null call.
			EventHandler handler = StepChanged;
			if (handler != null)
				handler(this, new EventArgs());
		}

		/// <summary>
		/// Header value to be shown in the header for the step.
		/// </summary>
		public abstract string Header { get; }

		/// <summary>
		/// Title of this step.
		/// </summary>
		public abstract string Title { get; }

		/// <summary>
		/// Returns whether the step is valid.
		/// </summary>
		/// <returns>Bool indicating whether the step is valid.</returns>
		public abstract bool IsValidToAdvance();

		/// <summary>
		/// Sets whether or not this is the current step being displayed to the user.
		/// </summary>
		public bool IsCurrentStep
		{
			get { return m_isCurrentStep; }
			set
			{
				// Ignoring equal values stops LoadStep from running again when a step that is
				// already current is set as current once more.
				if (value != m_isCurrentStep)
				{
					m_isCurrentStep = value;
					if (m_isCurrentStep)
					{
						// LoadStep runs before the change notification, so views reacting to
						// IsCurrentStep see the loaded data.
						LoadStep();
					}
					OnPropertyChanged("IsCurrentStep");
				}
			}
		}


		/// <summary>
		/// CopyDiscountsInfo used for all steps in the process.  Allows each step to know what
		/// the customer a discounts to be updated should be.
		/// </summary>
		public CopyDiscountsInfo CopyDiscountsInfo
		{
			// Read-only; derived steps fill m_oCopyDiscountsInfo, and it stays null until they do.
			get { return m_oCopyDiscountsInfo; }
		}

		/// <summary>
		/// Determines whether the SelectCustomer button should be displayed or not.
		/// </summary>
		public Visibility SelectCustomerVisibility { get; set; }

		/// <summary>
		/// Determines whether the Back button should be displayed or not.
		/// </summary>
		public Visibility BackVisibility { get; set; }

		/// <summary>
		/// Determines whether the Copy Discounts button should be displayed or not.
		/// </summary>
		public Visibility CopyDiscountsVisibility { get; set; }

		/// <summary>
		/// Determines whether the Save Results button should be displayed or not.
		/// </summary>
		public Visibility SaveResultsVisibility { get; set; }

		/// <summary>
		/// Determines whether the Cancel button should be displayed or not.
		/// </summary>
		public Visibility CancelVisibility { get; set; }

		/// <summary>
		/// Determines whether the Close button should be displayed or not.
		/// </summary>
		public Visibility CloseVisibility { get; set; }

		/// <summary>
		/// The copy discount process that needs to be done on the step (especially for those steps in which the copying
		/// takes a long time and we want to update the progress bar for the user's feedback) is to be overridden by the derived
		/// class and done in the method below.
		/// </summary>
		public virtual bool FinishStep()
		{
			// Default allows moving on; derived steps override this to do long-running copy work.
			return true;
		}

		/// <summary>
		/// Method that performs any necesssary logic to load each step in the process.
		/// </summary>
		public virtual void LoadStep()
		{
			// Default behavior is to do nothing.
			// Derived classes will do their own load specific to the step.

		}

		/// <summary>
		/// The ConnectionString used to connect to the database to copy the discounts.
		/// </summary>
		protected string m_sConnectionString;

		/// <summary>
		/// The GUID of the currently logged in user.
		/// </summary>
		protected Guid m_gUserID;

		/// <summary>
		/// The CopyDiscountsInfo that is used to determine information to be displayed in each
		/// step (ex: copy discounts from versus copy discounts to).
		/// </summary>
		protected CopyDiscountsInfo m_oCopyDiscountsInfo;
	}
}
