/*
 * Edits one client discount detail by keeping a working copy next to a snapshot, tracking unsaved
 * changes, adding and deleting effective date ranges, validating them and saving through
 * CustomRemoteDataAccess. LoadDiscountDetail clones the incoming detail, rebinds its preset to the
 * instance in the loaded preset list, fetches dates for an existing discount, stores a second
 * clone as the original, and subscribes to changes so that any edit sets IsDirty. Save and Cancel
 * are enabled only while dirty. Save validates, sends the working copy together with the original,
 * refreshes the snapshot and raises DiscountSaved. Cancel offers to save and otherwise restores
 * the snapshot.
 */
using System;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.ComponentModel;
using System.Linq;
using System.Text;
using System.Windows;
using System.Windows.Input;
using TormeVex;
using PrineDex;
using GarbeLia;
using TormeVex.WPF;

namespace ObbeLor.ViewModels
{
    public class DiscountDetailViewModel : BaseViewModel
    {
        private ClientDiscountDetail m_oCurrentClientDiscount;
        /// <summary>
        /// The snapshot from the last load, save or cancel; it is passed to SaveClientDiscount
        /// together with the working copy, and DoCancel restores from it.
        /// </summary>
        protected ClientDiscountDetail m_oOriginalClientDiscount;
        protected string m_sConnectionString;
        protected Guid m_gUserID;
        /// <summary>
        /// True when the loaded detail had no SelectedDiscount. It skips loading dates, leaves the
        /// current discount out of the available list, and is reported as NewRecord and then
        /// cleared after a successful save.
        /// </summary>
        protected bool m_bAddDiscount;
        /// <summary>
        /// True means percent mode and false means preset mode; UsePercentDiscount and
        /// UsePresetDiscount both read this one flag.
        /// </summary>
        private bool m_bIsDefaultPercent;
        private bool m_bDirty;
        private bool m_discountDetailEnabled;
        protected IUIWindowDialogService m_uiDialogService;
        protected DiscountList m_allDiscounts;
        private PresetDiscountList m_allPresetDiscounts;
        private DiscountList m_availableDiscounts;
        private Visibility m_bShowToolbarButton;

        public DiscountDetailViewModel(string connectionString, Guid userID)
        {
            m_sConnectionString = connectionString;
            m_gUserID = userID;

            SaveCommand = new RelayCommand(Save, CanSave);
            CancelCommand = new RelayCommand(Cancel, CanCancel);
            NewDateRangeCommand = new RelayCommand(NewDateRange, CanNewDateRange);
            DeleteDateRangeCommand = new RelayCommand(DeleteDateRange, CanDeleteDateRange);

            // Every discount and preset is fetched once here; the later preset rebinding and the
            // available-discount filtering search these lists.
            m_allDiscounts = CustomRemoteDataAccess.GetAllDiscounts(m_sConnectionString);
            m_allPresetDiscounts = CustomRemoteDataAccess.GetAllPresetDiscounts(m_sConnectionString);
            IsDirty = false;
            m_bIsDefaultPercent = true;
            m_discountDetailEnabled = false;
            m_uiDialogService = new WpfUIWindowDialogService();
        }

        public DiscountList AvailableDiscounts
        {
            get { return m_availableDiscounts; }
            set
            {
                m_availableDiscounts = value;
                OnPropertyChanged("AvailableDiscounts");
            }
        }

        public ClientDiscountDetail CurrentClientDiscount
        {
            get
            {
                return m_oCurrentClientDiscount;
            }
            set
            {
                if (value != m_oCurrentClientDiscount)
                {
                    m_oCurrentClientDiscount = value;
                    this.OnPropertyChanged("CurrentClientDiscount");
                }
            }
        }

        public PresetDiscountList PresetDiscounts
        {
            get { return m_allPresetDiscounts; }
            set
            {
                m_allPresetDiscounts = value;
                OnPropertyChanged("PresetDiscounts");
            }
        }

        public bool IsDefaultPercent
        {
            get
            {
                return m_bIsDefaultPercent;
            }
            // Raises the two derived mode properties as well as this one, and any real change
            // marks the editor dirty, which is why LoadDiscountDetail and DoCancel reset IsDirty
            // after setting this flag.
            protected set
            {
                if (m_bIsDefaultPercent != value)
                {
                    m_bIsDefaultPercent = value;
                    OnPropertyChanged("UsePresetDiscount");
                    OnPropertyChanged("UsePercentDiscount");
                    OnPropertyChanged("IsDefaultPercent");
                    this.IsDirty = true;
                }
            }
        }

        public bool UsePresetDiscount
        {
            get
            {
                return !m_bIsDefaultPercent;
            }
            // Turning preset mode on selects the first loaded preset, so it needs a loaded
            // CurrentClientDiscount and at least one preset; turning it off only flips the flag
            // and, unlike UsePercentDiscount, leaves the selected preset in place.
            set
            {
                if (this.IsDefaultPercent == value)
                {
                    this.IsDefaultPercent = !value;
                }
                if (value)
                {
                    CurrentClientDiscount.SelectedPresetDiscount = m_allPresetDiscounts[0];
                }
                OnPropertyChanged("CurrentClientDiscount");
            }
        }

        public bool UsePercentDiscount
        {
            get
            {
                return m_bIsDefaultPercent;
            }
            set
            {
                // The selected preset is cleared only on a real switch into percent mode;
                // assigning the value the flag already has does nothing.
                if (this.IsDefaultPercent != value)
                {
                    this.IsDefaultPercent = value;
                    if (CurrentClientDiscount != null)
                    {
                        CurrentClientDiscount.SelectedPresetDiscount = null;
                        OnPropertyChanged("CurrentClientDiscount");
                    }
                }
            }
        }

        public bool IsDirty
        {
            get
            {
                return m_bDirty;
            }
            set
            {
                if (m_bDirty != value)
                {
                    m_bDirty = value;
                    OnPropertyChanged("IsDirty");
                }
            }
        }

        public virtual bool DiscountDetailEnabled
        {
            get { return m_discountDetailEnabled; }
            set
            {
                if (m_discountDetailEnabled != value)
                {
                    m_discountDetailEnabled = value;
                    OnPropertyChanged("DiscountDetailEnabled");
                }
            }
        }

        public Visibility ShowToolbarButton
        {
            get { return m_bShowToolbarButton; }
            set { m_bShowToolbarButton = value; }
        }

        public ICommand SaveCommand { get; set; }
        public ICommand CancelCommand { get; set; }
        public ICommand NewDateRangeCommand { get; set; }
        public ICommand DeleteDateRangeCommand { get; set; }

        public event DiscountSavedEventHandler DiscountSaved;

        protected void OnDiscountSaved(DiscountSavedEventArgs e)
        {
            if (DiscountSaved != null)
                DiscountSaved(this, e);
        }

        private bool CanCancel()
        {
            return this.IsDirty;
        }

        private void Cancel()
        {
            // Only an explicit Save answer saves. Any other result reverts to the snapshot, and if
            // the save itself fails, nothing is reverted and the edits stay in place.
            Nullable<bool> saveThem = CheckForSave();
            if (saveThem.HasValue && saveThem.Value)
            {
                if (SaveDiscountDetail())
                {
                    DiscountSavedEventArgs args = new DiscountSavedEventArgs();
                    args.NewRecord = m_bAddDiscount;
                    args.SavedClientDiscount = m_oCurrentClientDiscount;
                    m_bAddDiscount = false;
                    OnDiscountSaved(args);
                }
            }
            else
            {
                DoCancel();
            }
        }

        /// <summary>
        /// Detaches from the current copy, makes the snapshot current, and then takes a fresh clone
        /// as the new snapshot so the editor never edits its own snapshot instance. IsDirty is
        /// cleared last because setting the mode flag can mark the editor dirty.
        /// </summary>
        protected virtual void DoCancel()
        {
            m_oCurrentClientDiscount.PropertyChanged -= ClientDiscountDataChanged;
            CurrentClientDiscount = m_oOriginalClientDiscount;
            m_oOriginalClientDiscount = m_oCurrentClientDiscount.Clone();
            m_oCurrentClientDiscount.PropertyChanged += ClientDiscountDataChanged;
            IsDefaultPercent = m_oCurrentClientDiscount.SelectedPresetDiscount == null;
            this.IsDirty = false;
        }

        private bool CanSave()
        {
            return this.IsDirty;
        }

        private void Save()
        {
            if (SaveDiscountDetail())
            {
                DiscountSavedEventArgs args = new DiscountSavedEventArgs();
                args.NewRecord = m_bAddDiscount;
                args.SavedClientDiscount = m_oCurrentClientDiscount;
                m_bAddDiscount = false;
                OnDiscountSaved(args);
            }
        }

        private bool CanDeleteDateRange()
        {
            bool retVal = false;
            if (m_oCurrentClientDiscount != null && m_oCurrentClientDiscount.EffectiveDates != null)
            {
                // Enabled while at least one date range in the grid is selected.
                retVal = m_oCurrentClientDiscount.EffectiveDates.Any(ed => ed.IsSelected == true);
            }
            return retVal;
        }

        private void DeleteDateRange()
        {
            WPFWindowDialogViewModel dlgVM = new WPFWindowDialogViewModel()
            {
                NegativeButtonName = "Cancel",
                PositiveButtonName = "Delete",
                ShowCancelButton = false,
                ShowNegativeButton = true,
                ShowPositiveButton = true,
                Text = "Are you sure you want to delete the selected date range(s)?"
            };

            Nullable<bool> decision = m_uiDialogService.ShowDialog("Confirm Cancel", dlgVM);

            // Deletes only on an explicit true; a null or false result keeps the ranges.
            if (decision.HasValue && decision.Value == true)
            {
                // ToList gives a separate list, so ranges can be removed from EffectiveDates while
                // it is being walked, and each removed range is detached from the change handler.
                List<ClientDiscountEffectiveDate> dates = m_oCurrentClientDiscount.EffectiveDates.ToList().FindAll(ed => ed.IsSelected == true);
                foreach (ClientDiscountEffectiveDate date in dates)
                {
                    date.PropertyChanged -= HandleEffectiveDateChange;
                    m_oCurrentClientDiscount.EffectiveDates.Remove(date);
                }
                this.IsDirty = true;
            }

        }

        /// <summary>
        /// A new range copies the selected discount's DiscountID, so it needs a discount to be
        /// chosen first.
        /// </summary>
        private bool CanNewDateRange()
        {
            return CurrentClientDiscount != null && CurrentClientDiscount.SelectedDiscount != null;
        }

        private void NewDateRange()
        {
            // The new range starts and ends now with a 0 percent rate, and it is subscribed so
            // that later edits mark the editor dirty.
            ClientDiscountEffectiveDate newDate = new ClientDiscountEffectiveDate();
            newDate.ClientID = m_oCurrentClientDiscount.ClientID;
            newDate.DiscountID = m_oCurrentClientDiscount.SelectedDiscount.DiscountID;
            newDate.StartDate = DateTime.Now;
            newDate.EndDate = DateTime.Now;
            newDate.LastUpdated = DateTime.Now;
            newDate.Percent = 0f;
            newDate.PropertyChanged += HandleEffectiveDateChange;
            m_oCurrentClientDiscount.EffectiveDates.Add(newDate);
            this.IsDirty = true;
        }

        /// <summary>
        /// The working copy is a clone, so the caller's object is not modified. A null argument
        /// empties the editor, disables it and forces percent mode.
        /// </summary>
        public virtual void LoadDiscountDetail(ClientDiscountDetail clientDiscount)
        {
            if (clientDiscount != null)
            {
                ClientDiscountDetail localClientDiscount = clientDiscount.Clone();
                if (localClientDiscount.SelectedDiscount == null)
                {
                    m_bAddDiscount = true;
                }
                else
                {
                    m_bAddDiscount = false;
                }

                if (m_oCurrentClientDiscount != null)
                {
                    // The previous working copy has its dates cleared and is detached, so it no
                    // longer marks this editor dirty.
                    m_oCurrentClientDiscount.ClearDates();
                    // Unsubscribe from changes
                    m_oCurrentClientDiscount.PropertyChanged -= ClientDiscountDataChanged;
                }

                // The preset is swapped for the matching instance from the loaded preset list,
                // found by PresetDiscountID, so a list-based selector can match it by reference.
                Guid presetId = localClientDiscount.SelectedPresetDiscount != null ? localClientDiscount.SelectedPresetDiscount.PresetDiscountID : Guid.Empty;

                localClientDiscount.SelectedPresetDiscount = m_allPresetDiscounts.FirstOrDefault(p => p.PresetDiscountID == presetId);

                // Dates are loaded before the snapshot is cloned, so the original that
                // SaveClientDiscount compares against already contains them.
                LoadEffectiveDates(localClientDiscount);

                m_oOriginalClientDiscount = localClientDiscount.Clone();

                m_oCurrentClientDiscount = localClientDiscount;
                // Subscribe to changes
                m_oCurrentClientDiscount.PropertyChanged += ClientDiscountDataChanged;

                IsDefaultPercent = m_oCurrentClientDiscount.SelectedPresetDiscount == null;

                DiscountDetailEnabled = true;
                // Runs after m_bAddDiscount and the working copy are set, because it reads the
                // ClientID and the add flag.
                LoadAvailableDiscountsForClient();
                OnPropertyChanged("CurrentClientDiscount");
            }
            else
            {
                CurrentClientDiscount = null;
                DiscountDetailEnabled = false;
                AvailableDiscounts = null;
                UsePercentDiscount = true;
            }

            // Clears the dirty flag that the load-time setters, such as IsDefaultPercent, may have
            // raised.
            IsDirty = false;

        }

        private Nullable<bool> CheckForSave()
        {
            WPFWindowDialogViewModel dlgVM = new WPFWindowDialogViewModel()
            {
                NegativeButtonName = "Don't Save",
                PositiveButtonName = "Save",
                ShowCancelButton = false,
                ShowNegativeButton = true,
                ShowPositiveButton = true,
                Text = "Do you want to save the client discount?"
            };

            return m_uiDialogService.ShowDialog("Confirm save", dlgVM);
        }

        /// <summary>
        /// Lists the current discount when an existing one is being edited, plus every discount the
        /// client does not have yet. For example, with all discounts {A, B, C} and the client
        /// holding A and B, editing A gives {A, C} and adding gives {C}.
        /// </summary>
        protected virtual void LoadAvailableDiscountsForClient()
        {
            DiscountList availableDisc= new DiscountList();
            ClientDiscountDetailList clientDisc = CustomRemoteDataAccess.GetClientDiscounts(m_oCurrentClientDiscount.ClientID, m_sConnectionString);

            // Add currently selected discount to the available list, allows us to toggle discount status
            if (m_bAddDiscount == false)
            {
                availableDisc.Add(m_oCurrentClientDiscount.SelectedDiscount);
            }

            foreach (Discount oDiscount in m_allDiscounts)
            {
                //Add only discounts that haven't been assigned to the client yet to the available list
                if (clientDisc.Any(cd => cd.SelectedDiscount.DiscountID == oDiscount.DiscountID) == false)
                {
                    availableDisc.Add(oDiscount);
                }
            }

            //Load Available Discounts, which populates the combobox
            AvailableDiscounts = availableDisc;
        }

        protected virtual void LoadEffectiveDates(ClientDiscountDetail clientDiscount)
        {
            // New discounts keep whatever dates came in. Existing ones take their dates from
            // storage, with each preset rebound to its loaded instance and each date subscribed
            // for dirty tracking.
            if (m_bAddDiscount == false)
            {
                ObservableCollection<ClientDiscountEffectiveDate> effectiveDates = CustomRemoteDataAccess.GetClientDiscountEffecitveDates(clientDiscount.ClientID, clientDiscount.SelectedDiscount.DiscountID, m_sConnectionString);

                foreach (ClientDiscountEffectiveDate oEffectiveDate in effectiveDates)
                {
                    Guid presetId = oEffectiveDate.PresetDiscount != null ? oEffectiveDate.PresetDiscount.PresetDiscountID : Guid.Empty;

                    oEffectiveDate.PresetDiscount = m_allPresetDiscounts.FirstOrDefault(p => p.PresetDiscountID == presetId);

                    oEffectiveDate.PropertyChanged += HandleEffectiveDateChange;
                }

                clientDiscount.EffectiveDates = effectiveDates;
            }
        }

        /// <summary>
        /// Returns false without a message when SaveClientDiscount returns false, after the
        /// validation dialog when validation fails, and after an error dialog when an exception is
        /// thrown. On success the snapshot is re-cloned so that the next save compares against what
        /// was stored.
        /// </summary>
        protected virtual bool SaveDiscountDetail()
        {
            bool retVal = false;
            if (ValidateDiscountData())
            {
                try
                {
                   
                    if (CustomRemoteDataAccess.SaveClientDiscount(m_oCurrentClientDiscount, m_oOriginalClientDiscount, m_gUserID, m_sConnectionString))
                    {
                        IsDirty = false;
                        retVal = true;
                        m_oOriginalClientDiscount = m_oCurrentClientDiscount.Clone();
                    }
                }
                catch (Exception ex)
                {
                    WPFWindowDialogViewModel dlgVM = new WPFWindowDialogViewModel()
                    {
                        PositiveButtonName = "Ok",
                        ShowCancelButton = false,
                        ShowNegativeButton = false,
                        ShowPositiveButton = true,
                        Text = "There was an error saving the data:" + Environment.NewLine + ex.Message
                    };

                    m_uiDialogService.ShowDialog("Error", dlgVM);
                }
            }

            return retVal;
        }

        /// <summary>
        /// Range numbers in the messages are 1-based. A start of MinValue or MaxValue counts as
        /// missing, and the end-before-start check runs only when an end is set.
        /// </summary>
        protected virtual void BuildErrorMessages(StringBuilder errorMessages)
        {
            bool hasDateError = false;
            if (CurrentClientDiscount.SelectedDiscount == null)
            {
                errorMessages.AppendLine("You must select a discount name.");
            }

            for (int i = 1; i <= CurrentClientDiscount.EffectiveDates.Count; i++)
            {
                ClientDiscountEffectiveDate ed = CurrentClientDiscount.EffectiveDates[i - 1];
                if (ed.StartDate == DateTime.MinValue || ed.StartDate == DateTime.MaxValue)
                {
                    errorMessages.AppendFormat("Effective date range {0} is missing a start date.", i.ToString());
                    errorMessages.AppendLine();
                    hasDateError = true;
                }
                if (ed.EndDate != DateTime.MinValue && ed.EndDate != DateTime.MaxValue)
                {
                    if (ed.StartDate > ed.EndDate)
                    {
                        errorMessages.AppendFormat("Effective date range {0} has an end date before the start date.", i.ToString());
                        errorMessages.AppendLine();
                        hasDateError = true;
                    }
                }

                // This is a side effect of validation: a blank end becomes MaxValue, which makes
                // the range open-ended both for the overlap check below and for the data that is
                // saved.
                if (ed.EndDate == DateTime.MinValue)
                {
                    ed.EndDate = DateTime.MaxValue;
                }
            }

            // Overlap is checked only when every range has valid dates, and the test is inclusive.
            // For example, range 1 covering days 1 to 90 and range 2 starting on day 60 with no
            // end (now MaxValue) gives 90 >= 60 and MaxValue >= 1, so "1 and 2 overlap" is
            // reported.
            if (!hasDateError)
            {
                for (int outer = 0; outer < CurrentClientDiscount.EffectiveDates.Count; outer++)
                {
                    ClientDiscountEffectiveDate outerDate = CurrentClientDiscount.EffectiveDates[outer];
                    DateTime outerStartDate = outerDate.StartDate;
                    DateTime outerEndDate = outerDate.EndDate;
                    for (int i = outer + 1; i < CurrentClientDiscount.EffectiveDates.Count; i++)
                    {
                        ClientDiscountEffectiveDate innerDate = CurrentClientDiscount.EffectiveDates[i];
                        DateTime innerStartDate = innerDate.StartDate;
                        DateTime innerEndDate = innerDate.EndDate;

                        if (innerEndDate >= outerStartDate && outerEndDate >= innerStartDate)
                        {
                            errorMessages.AppendFormat("Effective dates {0} and {1} overlap", (outer + 1).ToString(), (i + 1).ToString());
                            errorMessages.AppendLine();
                            // Stops after the first overlap found for this outer range, so each
                            // outer range reports at most one overlap.
                            break;
                        }
                    }
                }
            }
        }

        /// <summary>
        /// Any text that BuildErrorMessages adds fails validation, and all the messages are shown
        /// together in one dialog.
        /// </summary>
        protected bool ValidateDiscountData()
        {
            StringBuilder errorMessages = new StringBuilder();
            bool errorsExist = false;

            BuildErrorMessages(errorMessages);

            if (errorMessages.Length > 0)
            {
                errorsExist = true;
                WPFWindowDialogViewModel dlgVM = new WPFWindowDialogViewModel()
                {
                    PositiveButtonName = "Ok",
                    ShowCancelButton = false,
                    ShowNegativeButton = false,
                    ShowPositiveButton = true,
                    Text = "There are errors with the discount detail:" + Environment.NewLine + errorMessages.ToString()
                };

                m_uiDialogService.ShowDialog("Validation errors", dlgVM);
            }

            return !errorsExist;
        }

        /// <summary>
        /// Any change on the working copy marks the editor dirty and re-raises
        /// CurrentClientDiscount so that bindings on its nested values refresh.
        /// </summary>
        protected virtual void ClientDiscountDataChanged(object sender, PropertyChangedEventArgs e)
        {
            IsDirty = true;
            OnPropertyChanged("CurrentClientDiscount");
        }

        /// <summary>
        /// A date-range edit only marks the editor dirty; CurrentClientDiscount is not re-raised.
        /// </summary>
        protected void HandleEffectiveDateChange(object sender, PropertyChangedEventArgs e)
        {
            IsDirty = true;
        }
    }

    public class DiscountSavedEventArgs
    {
        /// <summary>
        /// Copied from m_bAddDiscount just before that flag is cleared, so it is true only for the
        /// first save of a discount that was newly added.
        /// </summary>
        public bool NewRecord { get; set; }
        public ClientDiscountDetail SavedClientDiscount { get; set; }
    }
}
