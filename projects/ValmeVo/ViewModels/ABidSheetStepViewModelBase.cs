/*
 * Defines the common base for the bid-sheet step view models: each step reports whether it is the
 * current step, whether it can be jumped to (IsActive) and whether its own work is complete
 * (IsReady). Making a step current runs its LoadStep hook, the jump command raises StepChanged,
 * and a change in readiness is pushed through StatusChanged rather than PropertyChanged.
 * ReadyStatusChanged lets one step's IsActive follow another step's readiness. Derived
 * constructors must assign the protected fields before GetCallConfigurator or CreateLineItemMaster
 * read them.
 */
using ZALDETIA.ApplicationObject;
using ZALDETIA.CallOldParadigm;
using TormeVex;
using TormeVex.Quotation;
using ZALDETIA.PKTesting;
using ValmeVoTypes;
using System;
using System.ComponentModel;
using System.Windows.Input;

namespace ValmeVo.ViewModels
{
    public abstract class ABidSheetStepViewModelBase : INotifyPropertyChanged
    {
        /// <summary>
        /// Only changes through IsCurrentStep, whose setter runs LoadStep each time this becomes
        /// true.
        /// </summary>
        bool m_isCurrentStep;
        bool m_isReady;

        /// <summary>
        /// These protected fields are assigned by derived constructors; GetCallConfigurator needs
        /// m_oAppObject, m_gClientId, m_bidSheet and m_oVersionInfo, and CreateLineItemMaster needs
        /// m_oVersionInfo.
        /// </summary>
        protected BidSheet m_bidSheet;
        protected clsApplicationObject m_oAppObject;
        protected Guid m_gClientId;
        protected ConfiguratorStruct m_oVersionInfo;
        protected bool m_isActive;

        public abstract string DisplayName { get; }

        public abstract bool IsValidToAdvance();

        /// <summary>
        /// Builds a local quote from newly constructed segment objects, gives it the bid sheet's
        /// effective date as an override, then asks CommonFunctions for a configurator bound to
        /// this version info and quote, passing a zero handle.
        /// </summary>
        protected CallConfigurator GetCallConfigurator()
        {
            BusinessSegment businessSegment = new BusinessSegment();
            MarketSegment marketSegment = new MarketSegment();

            clsQuotation oQuoteLocal = CommonFunctions.GetQuote(m_oAppObject, m_gClientId, businessSegment, marketSegment.ID, false);
            IntPtr hColorChangeDB = IntPtr.Zero;
            oQuoteLocal.EffectiveDate = m_bidSheet.QuoteEffectiveDate;
            oQuoteLocal.IsEffectiveDateOverridden = true;

            return CommonFunctions.GetCallConfigurator(m_oVersionInfo, m_oAppObject, oQuoteLocal, hColorChangeDB);
        }

        /// <summary>
        /// Copies the configurator identity and product knowledge version from m_oVersionInfo into
        /// a new line item master that is flagged as having its unit configuration loaded.
        /// </summary>
        protected clsLineItemMaster CreateLineItemMaster()
        {
            return new clsLineItemMaster
            {
                ProductKnowledgeVer = m_oVersionInfo.PKVersion,
                ConfiguratorID = m_oVersionInfo.ConfiguratorID,
                ConfiguratorVersion = m_oVersionInfo.Version,
                ConfiguratorClass = m_oVersionInfo.ClassToLoad,
                IsUnitConfigurationLoaded = true
            };
        }
        public bool IsCurrentStep
        {
            get { return m_isCurrentStep; }
            set
            {
                // LoadStep runs before PropertyChanged is raised, so listeners see an already
                // loaded step; setting the value back to false unloads nothing.
                if (value != m_isCurrentStep)
                {
                    m_isCurrentStep = value;
                    if (m_isCurrentStep)
                        LoadStep();
                    OnPropertyChanged("IsCurrentStep");
                }
            }
        }
        public bool IsActive
        {
            get { return m_isActive; }
            set
            {
                if (value != m_isActive)
                {
                    m_isActive = value;
                    OnPropertyChanged("IsActive");
                    // CanJumpToStep reads m_isActive, so the requery makes JumpToStepCommand
                    // re-evaluate its enabled state.
                    CommandManager.InvalidateRequerySuggested();// this is done to requery all commands once
                }
            }
        }
        public bool IsReady
        {
            get { return m_isReady; }
            set
            {
                if (value != m_isReady)
                {
                    m_isReady = value;
                    // Readiness is announced only through StatusChanged; no PropertyChanged is
                    // raised for IsReady.
                    OnStatusChanged(value);
                }
            }
        }
        public ICommand JumpToStepCommand { get; set; }

        protected bool CanJumpToStep()
        {
            return m_isActive;
        }

        /// <summary>
        /// Does not set IsCurrentStep itself; a StepChanged subscriber has to decide which step
        /// becomes current.
        /// </summary>
        protected void JumpToStep()
        {
            OnStepChanged();
        }
        public event EventHandler StepChanged;
        private void OnStepChanged()
        {
            var handler = this.StepChanged;
            if (handler != null)
            {
                handler(this, new System.EventArgs());
            }
        }
        public delegate void StatusChangedHandler(ABidSheetStepViewModelBase sender, StepStatusChangedEventArgs e);
        public event StatusChangedHandler StatusChanged;
        protected void OnStatusChanged(bool isReady)
        {
            StatusChangedHandler handler = this.StatusChanged;
            if (handler != null)
            {
                handler(this, new StepStatusChangedEventArgs { StepIsReady = isReady });
            }
        }
        /// <summary>
        /// Its signature matches StatusChangedHandler, so it can be subscribed to another step's
        /// StatusChanged, making this step jumpable exactly while that step reports ready.
        /// </summary>
        public void ReadyStatusChanged(object sender, StepStatusChangedEventArgs e)
        {
            IsActive = e.StepIsReady;
        }
        //the following methods are overridden by the inheriting classes if needed
        public virtual void LoadStep()
        { }

        /// <summary>
        /// The default lets the step finish; derived steps return false to keep it open.
        /// </summary>
        public virtual bool FinishStep()
        {
            return true;
        }

        public event PropertyChangedEventHandler PropertyChanged;
        protected virtual void OnPropertyChanged(string propertyName)
        {
            var handler = PropertyChanged;
            handler?.Invoke(this, new PropertyChangedEventArgs(propertyName));
        }
    }
}
