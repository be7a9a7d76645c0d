// Written from its callers (BidSheetDialog, and the steps' base class, whose current, ready
// and active state and jump command a wizard drives).
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Windows.Input;
using TormeVex;
using ValmeVoTypes;
using ZALDETIA.ApplicationObject;

namespace ValmeVo.ViewModels
{
    /// <summary>
    /// The bid sheet wizard for one client: the sheet, its steps in order (units, dimensions,
    /// questions, output), the current step, and back, next, finish and cancel.
    /// </summary>
    public class BidSheetWizardViewModel : INotifyPropertyChanged
    {
        ABidSheetStepViewModelBase m_currentStep;

        /// <summary>
        /// The sheet is for the newest PK of the PK configurator (as ZALDETIA.PKTesting's PK tests take it), with
        /// the configured most rows; the numbers the units step names are read from the same
        /// configuration. The units step is current from the start.
        /// </summary>
        public BidSheetWizardViewModel(clsApplicationObject appObject, Guid clientID)
        {
            Constants.Configuration = appObject.AppConfig;
            ConfiguratorStruct versionInfo = appObject.LocalDataAccess.GetNewestVersion(appObject.LocalDataAccess.GetConfiguratorID(ConfiguratorTypes.PK));
            BidSheet = new BidSheet(appObject, clientID, versionInfo)
            {
                MaximumConfigurationsAllowed = Constants.Number(appObject.AppConfig.BidSheetMaximumConfigurationsAllowed, "BidSheetMaximumConfigurationsAllowed")
            };

            Steps = new List<ABidSheetStepViewModelBase>
            {
                new BidSheetUnitsStepViewModel(BidSheet),
                new BidSheetDimensionsStepViewModel(BidSheet),
                new BidSheetQuestionsStepViewModel(BidSheet),
                new BidSheetOutputStepViewModel(BidSheet)
            };
            for (int i = 0; i < Steps.Count; i++)
            {
                // A step can be jumped to once the one before it is ready.
                if (i > 0)
                    Steps[i - 1].StatusChanged += Steps[i].ReadyStatusChanged;
                Steps[i].StepChanged += (sender, e) => MoveTo((ABidSheetStepViewModelBase)sender);
            }

            BackCommand = new RelayCommand(() => MoveTo(Steps[CurrentIndex - 1]), () => CurrentIndex > 0 && !IsGenerating);
            NextCommand = new RelayCommand(() => MoveTo(Steps[CurrentIndex + 1]), () => CurrentIndex < Steps.Count - 1 && CurrentStep.IsValidToAdvance());
            FinishCommand = new RelayCommand(OnRequestClose, () => CurrentIndex == Steps.Count - 1 && !IsGenerating);
            CancelCommand = new RelayCommand(OnRequestClose, () => !IsGenerating);

            CurrentStep = Steps[0];
        }

        public BidSheet BidSheet { get; private set; }
        public List<ABidSheetStepViewModelBase> Steps { get; private set; }

        /// <summary>Setting it makes the old step no longer current and loads the new one.</summary>
        public ABidSheetStepViewModelBase CurrentStep
        {
            get { return m_currentStep; }
            private set
            {
                if (m_currentStep != null)
                    m_currentStep.IsCurrentStep = false;
                m_currentStep = value;
                m_currentStep.IsCurrentStep = true;
                OnPropertyChanged("CurrentStep");
            }
        }

        public ICommand BackCommand { get; private set; }
        public ICommand NextCommand { get; private set; }
        public ICommand FinishCommand { get; private set; }
        /// <summary>The dialog closes only while this can run: not while the sheet is being made.</summary>
        public ICommand CancelCommand { get; private set; }

        public event EventHandler RequestClose;

        int CurrentIndex { get { return Steps.IndexOf(m_currentStep); } }

        bool IsGenerating { get { return ((BidSheetOutputStepViewModel)Steps[Steps.Count - 1]).IsGeneratingBidSheet; } }

        /// <summary>Going forward, the current step must finish first (its row limit); going back it need not.</summary>
        void MoveTo(ABidSheetStepViewModelBase step)
        {
            if (step == m_currentStep || (Steps.IndexOf(step) > CurrentIndex && !m_currentStep.FinishStep()))
                return;
            CurrentStep = step;
        }

        void OnRequestClose()
        {
            RequestClose?.Invoke(this, EventArgs.Empty);
        }

        public event PropertyChangedEventHandler PropertyChanged;
        void OnPropertyChanged(string propertyName)
        {
            PropertyChanged?.Invoke(this, new PropertyChangedEventArgs(propertyName));
        }
    }
}
