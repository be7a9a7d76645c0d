/*
 * Runs a three-step wizard for copying client company discounts, where one CopyDiscountsInfo built
 * from the connection string, user, client and discount list is handed to every step so they all
 * read and write the same selections. The Next, Back and Copy commands move CurrentStep by index,
 * and each is enabled only at one particular step index. A step can also ask to become current by
 * raising StepChanged, and that request goes through only if the current step's FinishStep returns
 * true. Cancel and Close both raise RequestClose so the host can close the window, while Close and
 * SaveResults wait until the shared info reports Done.
 */
using System;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using TormeVex.WPF;
using PrineDex;
using GarbeLia;
using System.Windows.Input;

namespace ObbeLor.ViewModels
{
    public class CopyDiscountWizardViewModel : BaseViewModel
    {
        public event EventHandler RequestClose;

        private ReadOnlyCollection<ACopyDiscountViewModelBase> m_steps;
        private ACopyDiscountViewModelBase m_currentStep;

        /// <summary>
        /// The single state object that all three steps share; a selection made in one step is what
        /// the next step and the command guards see.
        /// </summary>
        private CopyDiscountsInfo m_oCopyDiscountInfo;

        public CopyDiscountWizardViewModel(string connectionString, Guid userID, Guid clientID, List<ClientCompanyDiscount> discounts)
        {
            m_oCopyDiscountInfo = new CopyDiscountsInfo(connectionString, userID, clientID);
            m_oCopyDiscountInfo.Discounts = discounts;

            // SelectCustomerCommand and CopyDiscountsCommand both call GoNext. They differ only in
            // their guards: the first needs step 0 to validate, and the second needs step 1 with
            // at least one selected client.
            SelectCustomerCommand = new RelayCommand(() => { this.GoNext(); }, () => { return CanGoSelectCustomer(); });
            BackCommand = new RelayCommand(() => { this.GoBack(); }, () => { return CanGoBack(); });
            CopyDiscountsCommand = new RelayCommand(() => { this.GoNext(); }, () => { return CanGoCopyDiscounts(); });
            CancelCommand = new RelayCommand(() => { this.Cancel(); }, () => { return this.CanCancel(); });
            SaveResultsCommand = new RelayCommand(() => { this.SaveResults(); }, () => { return this.CanSaveResults(); });
            CloseCommand = new RelayCommand(() => { this.Close(); }, () => { return this.CanClose(); });

            // The steps must be built after the shared info is filled in, because each step
            // receives it in its constructor; making Steps[0] current also sets its IsCurrentStep.
            CreateSteps();

            CurrentStep = Steps[0];
        }

        #region Public properties/commands

        public ReadOnlyCollection<ACopyDiscountViewModelBase> Steps
        {
            get { if (m_steps == null) CreateSteps(); return m_steps; }
        }

        public ACopyDiscountViewModelBase CurrentStep
        {
            get
            {
                return m_currentStep;
            }
            set
            {
                // Keeps exactly one step flagged as IsCurrentStep: the old step is cleared before
                // the new one is set, and nothing is raised when the same step is assigned again.
                if (value != m_currentStep)
                {
                    if (m_currentStep != null)
                    {
                        m_currentStep.IsCurrentStep = false;
                    }

                    m_currentStep = value;

                    if (m_currentStep != null)
                    {
                        m_currentStep.IsCurrentStep = true;
                    }

                    base.OnPropertyChanged("CurrentStep");
                }
            }
        }

        private int CurrentStepIndex
        {
            get
            {
                // Gives -1 when there is no current step, so every index-based guard then
                // evaluates to false.
                return CurrentStep == null ? -1 : Steps.IndexOf(CurrentStep);
            }
        }
         

        public ICommand SelectCustomerCommand {get;set;}
        private bool CanGoSelectCustomer()
        {
            return CurrentStepIndex == 0 && CurrentStep.IsValidToAdvance();
        }

        /// <summary>
        /// Has no bounds check of its own and relies on the command guards, which allow it only
        /// from index 0 or 1, so index + 1 stays within the three steps.
        /// </summary>
        private void GoNext()
        {
            CurrentStep = Steps[CurrentStepIndex + 1];
        }

        public ICommand BackCommand { get; set; }
        private bool CanGoBack()
        {
            // Back is offered only from the customer step, so the first step and the summary step
            // cannot go back.
            return CurrentStepIndex == 1;
        }

        private void GoBack()
        {
            CurrentStep = Steps[CurrentStepIndex - 1];
        }

        public ICommand CopyDiscountsCommand { get; set; }
        private bool CanGoCopyDiscounts()
        {
            return CurrentStepIndex == 1 && m_oCopyDiscountInfo.SelectedClients != null && m_oCopyDiscountInfo.SelectedClients.Count > 0;
        }

        public ICommand CancelCommand { get; set; }
        private bool CanCancel()
        {
            return true;
        }

        private void Cancel()
        {
            OnRequestClose();
        }

        public ICommand CloseCommand { get; set; }
        private bool CanClose()
        {
            return m_oCopyDiscountInfo.Done;
        }

        private void Close()
        {
            OnRequestClose();
        }

        public ICommand SaveResultsCommand { get; set; }
        private bool CanSaveResults()
        {
            return m_oCopyDiscountInfo.Done;
        }

        private void SaveResults()
        {
            // Depends on CreateSteps adding the summary step third; changing the step order means
            // this index must change too.
            CopyDiscountCopySummaryViewModel summary = m_steps[2] as CopyDiscountCopySummaryViewModel;
            summary.SaveResults();
        }
        #endregion

        #region Private helpers
        private void OnRequestClose()
        {
            // The handler is copied to a local first so that an unsubscribe between the null check
            // and the call cannot leave a null delegate.
            EventHandler handler = RequestClose;
            if (handler != null)
            {
                handler(this, new EventArgs());
            }
        }

        private void CreateSteps()
        {
            List<ACopyDiscountViewModelBase> steps = new List<ACopyDiscountViewModelBase>();
            ACopyDiscountViewModelBase selectDiscountStep = new CopyDiscountSelectDiscountViewModel(m_oCopyDiscountInfo);
            ACopyDiscountViewModelBase selectCustomerStep = new CopyDiscountSelectCustomerViewModel(m_oCopyDiscountInfo);
            ACopyDiscountViewModelBase copySummaryStep = new CopyDiscountCopySummaryViewModel(m_oCopyDiscountInfo);

            // Every step shares one handler, and the sender itself becomes the target step.
            selectDiscountStep.StepChanged += ChangeStep;
            selectCustomerStep.StepChanged += ChangeStep;
            copySummaryStep.StepChanged += ChangeStep;

            steps.Add(selectDiscountStep);
            steps.Add(selectCustomerStep);
            steps.Add(copySummaryStep);

            m_steps = new ReadOnlyCollection<ACopyDiscountViewModelBase>(steps);
        }

        /// <summary>
        /// The step that raises StepChanged asks to become current, and the step being left acts as
        /// the gate: when its FinishStep returns false, the wizard stays where it is.
        /// </summary>
        private void ChangeStep(object sender, EventArgs e)
        {
            if (CurrentStep.FinishStep())
            {
                ACopyDiscountViewModelBase targetStep = sender as ACopyDiscountViewModelBase;
                if (targetStep != null)
                    CurrentStep = targetStep;
            }
        }
        #endregion
    }
}
