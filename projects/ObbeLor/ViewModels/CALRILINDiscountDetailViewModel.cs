/*
 * Edits one client discount in a WPF view, where the discount applies either to the whole client
 * or to a single company of that client. LoadDiscountDetail clones the incoming discount and
 * points its preset, discount and company at the matching instances in the lists held here, so
 * selectors can show them. It loads the effective dates and keeps a second clone in
 * m_originalClientDiscount as the snapshot. BuildErrorMessages validates the edit, and may change
 * dates along the way. SaveDiscountDetail compares the current discount with the snapshot to
 * decide which records to delete and which removed dates to back up. DoCancel goes back to the
 * snapshot, and the company list is filtered through its default collection view.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Text;
using PrineDex;
using TormeVex;
using ObbeLor.Resources;
using System.Windows.Data;
using System.Collections.ObjectModel;
using System.Windows;
using System.Windows.Controls;

namespace ObbeLor.ViewModels
{
    public class CALRILINDiscountDetailViewModel : DiscountDetailViewModel
    {
        #region Members

        /// <summary>
        /// Single flag behind IsDefaultClient, ApplyToClient and ApplyToCompany: true means
        /// client-wide, false means one company. It starts true, so before any load the discount
        /// counts as client-wide.
        /// </summary>
        private bool m_bApplyToClient = true;
        /// <summary>
        /// Company list for the current client, fetched again on every LoadDiscountDetail. It may
        /// carry one extra entry that is flagged IsDeleted.
        /// </summary>
        private List<Company> m_oAllCompanies;
        private string m_sDiscountSearchText;
        private string m_sSearchText;
        /// <summary>
        /// Snapshot clone, taken at load, after a cancel and after each successful save. Validation
        /// and saving compare the current discount against it.
        /// </summary>
        protected ClientCompanyDiscount m_originalClientDiscount;

        #endregion

        #region Init

        public CALRILINDiscountDetailViewModel(string connectionString, Guid userID) : base(connectionString, userID)
        {
        }

        #endregion

        #region Properties

        /// <summary>
        /// Only a real change raises notifications and sets IsDirty. All three bound names are
        /// raised because ApplyToClient and ApplyToCompany read the same flag.
        /// </summary>
        public bool IsDefaultClient
        {
            get
            {
                return m_bApplyToClient;
            }
            private set
            {
                if (m_bApplyToClient != value)
                {
                    m_bApplyToClient = value;
                    OnPropertyChanged("ApplyToClient");
                    OnPropertyChanged("ApplyToCompany");
                    OnPropertyChanged("IsDefaultClient");
                    IsDirty = true;
                }
            }
        }

        #endregion

        #region Properties

        /// <summary>
        /// Combined into DiscountDetailEnabled, so a read-only view model never reports the detail
        /// as enabled.
        /// </summary>
        public bool ReadOnly { get; set; }

        /// <summary>
        /// Any assignment, true or false, clears the company on the current discount.
        /// CurrentClientDiscount must therefore be a non-null ClientCompanyDiscount here.
        /// </summary>
        public bool ApplyToClient
        {
            get
            {
                return m_bApplyToClient;
            }
            set
            {
                IsDefaultClient = value;
                ((ClientCompanyDiscount)CurrentClientDiscount).Company = null;
                OnPropertyChanged("CurrentClientDiscount");
            }
        }

        /// <summary>
        /// Inverse of ApplyToClient, but its setter leaves the company untouched.
        /// LoadDiscountDetail, DoCancel and ClientDiscountDataChanged use it to sync the mode with
        /// whether a company is set.
        /// </summary>
        public bool ApplyToCompany
        {
            get
            {
                return !m_bApplyToClient;
            }
            set
            {
                IsDefaultClient = !value;
            }
        }

        /// <summary>
        /// LoadDiscountDetail writes the field directly and raises this notification itself after
        /// it has finished changing the list.
        /// </summary>
        public List<Company> AvailableCompanies
        {
            get { return m_oAllCompanies; }
            set
            {
                m_oAllCompanies = value;
                OnPropertyChanged("AvailableCompanies");
            }
        }

        /// <summary>
        /// Filter predicate attached to the default view of AvailableCompanies. An empty search
        /// keeps every company. Otherwise both sides are upper-cased and matched against the name
        /// or IntegrationID2, so "acme" keeps "Acme Corp".
        /// </summary>
        private bool KeepCompany(object o)
        {
            bool bKeep = true;
            if (!String.IsNullOrEmpty(this.SearchText))
            {
                Company oCompany = (Company)o;
                if (oCompany != null)
                {
                    string sData = this.SearchText.ToUpper();
                    bKeep = oCompany.CompanyName.ToUpper().Contains(sData) || oCompany.IntegrationID2.ToUpper().Contains(sData);
                }
            }
            return bKeep;
        }

        /// <summary>
        /// Refreshing the default view makes KeepCompany run again over the list. The filter itself
        /// is attached at the end of LoadDiscountDetail, because each load brings a new list.
        /// </summary>
        public string SearchText
        {
            get { return m_sSearchText; }
            set
            {
                if (m_sSearchText != value)
                {
                    m_sSearchText = value;
                    OnPropertyChanged("SearchText");
                    CollectionViewSource.GetDefaultView(AvailableCompanies).Refresh();
                }
            }
        }

        /// <summary>
        /// A non-empty search builds a new DiscountList of the entries in m_allDiscounts whose name
        /// holds the text, ignoring case, so "ship" keeps "Free Shipping". Null or empty brings
        /// back the full list.
        /// </summary>
        public string DiscountSearchText
        {
            get { return m_sDiscountSearchText; }
            set
            {
                if (m_sDiscountSearchText != value)
                {
                    m_sDiscountSearchText = value;
                    OnPropertyChanged("DiscountSearchText");
                    if (!string.IsNullOrEmpty(m_sDiscountSearchText))
                    {
                        DiscountList DiscountList = new DiscountList();
                        DiscountList.AddRange(m_allDiscounts.FindAll(discount => discount.DiscountName.ToUpper().Contains(m_sDiscountSearchText.ToUpper())).ToList());
                        this.AvailableDiscounts = DiscountList;
                    }
                    else { this.AvailableDiscounts = m_allDiscounts; }
                    OnPropertyChanged("AvailableDiscounts");
                }
            }
        }

        /// <summary>
        /// Assignments still go to the base setter; only the value read here also takes ReadOnly
        /// into account.
        /// </summary>
        public override bool DiscountDetailEnabled
        {
            get
            {
                return base.DiscountDetailEnabled && !ReadOnly;
            }
        }

        #endregion

        #region Methods

        /// <summary>
        /// The order of steps matters: the add flag must be set before LoadEffectiveDates, the
        /// handler must move before the swap, and the snapshot must be taken after the lookups.
        /// </summary>
        public override void LoadDiscountDetail(ClientDiscountDetail clientDiscount)
        {
            if (clientDiscount != null)
            {
                // Works on a clone so that edits leave the caller's object alone until a save.
                ClientCompanyDiscount currentDiscount = ((ClientCompanyDiscount)clientDiscount).Clone();

                // A discount with no selected discount counts as new. LoadEffectiveDates skips new
                // ones, and the duplicate checks treat them as adds.
                if (currentDiscount.SelectedDiscount == null)
                    m_bAddDiscount = true;
                else
                    m_bAddDiscount = false;

                // The outgoing discount is unhooked first, so that its later changes don't mark
                // this editor dirty.
                if (CurrentClientDiscount != null)
                {
                    CurrentClientDiscount.ClearDates();
                    CurrentClientDiscount.PropertyChanged -= ClientDiscountDataChanged;
                }

                // Points the preset at the instance in PresetDiscounts with the same ID, or null
                // when none matches, so the selector can match it by reference.
                Guid presetId = currentDiscount.SelectedPresetDiscount != null ? currentDiscount.SelectedPresetDiscount.PresetDiscountID : Guid.Empty;
                currentDiscount.SelectedPresetDiscount = PresetDiscounts.FirstOrDefault(p => p.PresetDiscountID == presetId);

                LoadEffectiveDates(currentDiscount);
                CurrentClientDiscount = currentDiscount;
                CurrentClientDiscount.PropertyChanged += ClientDiscountDataChanged;
                IsDefaultPercent = (CurrentClientDiscount.SelectedPresetDiscount == null);
                DiscountDetailEnabled = !((ClientCompanyDiscount)CurrentClientDiscount).IsDeleted;

                LoadAvailableDiscountsForClient();
                // Fetched only after CurrentClientDiscount is set, because the query uses its
                // ClientID.
                m_oAllCompanies = GarbeLia.CustomRemoteDataAccess.GetCompanyList(CurrentClientDiscount.ClientID, m_sConnectionString);

                // A company that is no longer in the client's list is flagged IsDeleted and
                // appended, so the saved choice can still be shown.
                if (currentDiscount.Company != null && !this.AvailableCompanies.Exists(c => c.CompanyID == currentDiscount.Company.CompanyID))
                {
                    currentDiscount.Company.IsDeleted = true;
                    this.AvailableCompanies.Add(currentDiscount.Company);
                }
                Guid gCompanyID = currentDiscount.Company != null ? currentDiscount.Company.CompanyID : Guid.Empty;
                currentDiscount.Company = AvailableCompanies.FirstOrDefault(p => p.CompanyID == gCompanyID);
                // Goes through IsDefaultClient and may set IsDirty. The IsDirty = false at the end
                // of the method undoes that.
                ApplyToCompany = (currentDiscount.Company != null);
                OnPropertyChanged("AvailableCompanies");

                // Taken after all lookups, so later comparisons see the resolved objects.
                m_originalClientDiscount = currentDiscount.Clone();
                OnPropertyChanged("CurrentClientDiscount");

                CollectionViewSource.GetDefaultView(AvailableCompanies).Filter = KeepCompany;;
            }
            else
            {
                // A null input clears the editor and disables it. UsePercentDiscount goes back to
                // true.
                CurrentClientDiscount = null;
                DiscountDetailEnabled = false;
                AvailableDiscounts = null;
                UsePercentDiscount = true;
            }
            // Runs last for both branches, so the property assignments above leave the editor
            // clean.
            IsDirty = false;
        }

        /// <summary>
        /// Resets the list to the full m_allDiscounts, so any discount search filter is dropped
        /// even though DiscountSearchText keeps its text. The selected discount is then pointed at
        /// the instance with the same ID, or set to null.
        /// </summary>
        protected override void LoadAvailableDiscountsForClient()
        {
            AvailableDiscounts = m_allDiscounts;
            Guid gDicsountId = CurrentClientDiscount.SelectedDiscount != null ? CurrentClientDiscount.SelectedDiscount.DiscountID : Guid.Empty;
            CurrentClientDiscount.SelectedDiscount = AvailableDiscounts.FirstOrDefault(p => p.DiscountID == gDicsountId);				
            OnPropertyChanged("AvailableDiscounts");
        }

        /// <summary>
        /// Only existing discounts load dates; a new one keeps what it has. SelectedDiscount is
        /// dereferenced here, and LoadDiscountDetail clears the add flag only when it is set.
        /// </summary>
        protected override void LoadEffectiveDates(ClientDiscountDetail clientDiscount)
        {
            if (!m_bAddDiscount)
            {
                ObservableCollection<ClientDiscountEffectiveDate> effectiveDates = new ObservableCollection<ClientDiscountEffectiveDate>();
                // A client-wide discount loads its dates by client and discount ID. A company
                // discount loads them by its ClientCompanyDiscountID with the flag false.
                if (((ClientCompanyDiscount)clientDiscount).Company == null)
                {
                    effectiveDates = GarbeLia.CustomRemoteDataAccess.GetClientDiscountEffecitveDates(clientDiscount.ClientID, clientDiscount.SelectedDiscount.DiscountID, m_sConnectionString);
                }
                else
                {
                    effectiveDates = GarbeLia.CustomRemoteDataAccess.GetClientDiscountEffectiveDates(((ClientCompanyDiscount)clientDiscount).ClientCompanyDiscountID, false, m_sConnectionString);
                }

                // For a deleted discount this fetch replaces the one above and uses its
                // deleted-record ID with the flag true.
                if (((ClientCompanyDiscount)clientDiscount).IsDeleted)
                {
                    effectiveDates = GarbeLia.CustomRemoteDataAccess.GetClientDiscountEffectiveDates(((ClientCompanyDiscount)clientDiscount).DeletedClients2DiscountsID, true, m_sConnectionString);
                }

                // Each date gets the owning client and discount IDs and the preset instance from
                // PresetDiscounts, and is hooked to HandleEffectiveDateChange.
                foreach (ClientDiscountEffectiveDate effectiveDate in effectiveDates)
                {
                    effectiveDate.ClientID = clientDiscount.ClientID;
                    effectiveDate.DiscountID = clientDiscount.SelectedDiscount.DiscountID;
                    Guid presetId = effectiveDate.PresetDiscount != null ? effectiveDate.PresetDiscount.PresetDiscountID : Guid.Empty;
                    effectiveDate.PresetDiscount = PresetDiscounts.FirstOrDefault(p => p.PresetDiscountID == presetId);
                    effectiveDate.PropertyChanged += HandleEffectiveDateChange;
                }

                clientDiscount.EffectiveDates = effectiveDates;
            }
        }

        /// <summary>
        /// The snapshot becomes the current discount and is then cloned again, so that further
        /// edits can't reach the new snapshot. IsDirty is cleared last, because the ApplyToCompany
        /// call can set it.
        /// </summary>
        protected override void DoCancel()
        {
            CurrentClientDiscount.PropertyChanged -= ClientDiscountDataChanged;
            CurrentClientDiscount = m_originalClientDiscount;
            IsDefaultPercent = (m_originalClientDiscount.SelectedPresetDiscount == null);
            m_originalClientDiscount = ((ClientCompanyDiscount)CurrentClientDiscount).Clone();
            CurrentClientDiscount.PropertyChanged += ClientDiscountDataChanged;
            ApplyToCompany = (m_originalClientDiscount.Company != null);
            OnPropertyChanged("CurrentClientDiscount");
            IsDirty = false;
        }

        /// <summary>
        /// Returns true unless the snapshot has a selected discount and one of two things holds.
        /// Either the current discount has the same name, or it has the same ID with a
        /// ClientCompanyDiscountID assigned and the client-wide count for it is above zero. The
        /// count is always queried in that branch, and it needs a selected discount on the current
        /// record.
        /// </summary>
        public bool IsNewDiscount()
        {
            bool isNew = true;
            if (m_originalClientDiscount != null && m_originalClientDiscount.SelectedDiscount != null)
            {
                int total;
                
                bool isAssigned = false;
                isAssigned = ((m_originalClientDiscount.SelectedDiscount.DiscountID == CurrentClientDiscount.SelectedDiscount.DiscountID) && (m_originalClientDiscount.ClientCompanyDiscountID != Guid.Empty));
                total = GarbeLia.CustomRemoteDataAccess.GetClientDiscountCount(CurrentClientDiscount.ClientID, CurrentClientDiscount.SelectedDiscount.DiscountID, Guid.Empty, m_sConnectionString);

                if ((m_originalClientDiscount.SelectedDiscount.DiscountName == CurrentClientDiscount.SelectedDiscount.DiscountName) || (isAssigned && total > 0))
                {
                    isNew = false;
                }
            }

            return isNew;
        }


        /// <summary>
        /// Appends one line per problem. The dialog answers and the change of open end dates to
        /// DateTime.MaxValue alter CurrentClientDiscount while it validates.
        /// </summary>
        protected override void BuildErrorMessages(StringBuilder errorMessages)
        {
            // Set by any per-range error, such as a missing start or an end before the start. When
            // set, the overlap pass below is skipped.
            bool overlapCorrected = false;

            if (CurrentClientDiscount.SelectedDiscount == null)
            {
                errorMessages.AppendLine("You must select a discount name.");
            }

            // Runs from 1 so that messages number the ranges in their stored order, starting at 1.
            for (var i = 1; i <= CurrentClientDiscount.EffectiveDates.Count; i++)
            {
                ClientDiscountEffectiveDate effectiveDate = this.CurrentClientDiscount.EffectiveDates[i - 1];

                // DateTime.MinValue and DateTime.MaxValue both count as no start date.
                if (effectiveDate.StartDate == DateTime.MinValue || effectiveDate.StartDate == DateTime.MaxValue)
                {
                    errorMessages.AppendFormat("Effective date range {0} is missing a start date.", i.ToString());
                    errorMessages.AppendLine();
                    overlapCorrected = true;
                }

                if (effectiveDate.EndDate != DateTime.MinValue && effectiveDate.EndDate != DateTime.MaxValue)
                {
                    if (effectiveDate.StartDate > effectiveDate.EndDate)
                    {
                        errorMessages.AppendFormat("Effective date range {0} has an end date before the start date.", i.ToString());
                        errorMessages.AppendLine();
                        overlapCorrected = true;
                    }
                }

                // An empty end date becomes DateTime.MaxValue, so an open-ended range sorts and
                // compares as lasting forever.
                if (effectiveDate.EndDate == DateTime.MinValue)
                {
                    effectiveDate.EndDate = DateTime.MaxValue;
                }
            }

            if (!overlapCorrected)
            {
                // Sorted by start, so each range only needs to be compared with the ranges that
                // start after it. The numbers i + 1 and j + 1 in the messages below are positions
                // in this sorted order.
                List<ClientDiscountEffectiveDate> orderedEffectiveDateList = CurrentClientDiscount.EffectiveDates.OrderBy(d => d.StartDate).ToList();

                for (int i = 0; i < orderedEffectiveDateList.Count; i++)
                {
                    DateTime endDate = orderedEffectiveDateList[i].EndDate;

                    for (int j = i + 1; j < orderedEffectiveDateList.Count; j++)
                    {
                        DateTime startDate = orderedEffectiveDateList[j].StartDate;

                        WPFWindowDialogViewModel warningMessage = new WPFWindowDialogViewModel();
                        warningMessage.PositiveButtonName = "Yes";
                        warningMessage.CancelButtonName = "No";
                        warningMessage.ShowCancelButton = true;
                        warningMessage.ShowNegativeButton = false;
                        warningMessage.ShowPositiveButton = true;
                        warningMessage.Text = Strings.ThereAreErrorsWithTheDiscountDetail +
                            Environment.NewLine +
                            string.Format(Strings.EffectiveDatesOverlapDoYouWantToContinueToProcessIt, (i + 1).ToString(), (j + 1).ToString());

                        bool canOverlap = false;
                        // Two ranges overlap when the earlier one ends on or after the later one's
                        // start. Yes trims the earlier range: with a range ending on day 20 and
                        // the next starting on day 15, its end becomes day 14. Any other answer
                        // records an error. Either way, checking moves on to the next earlier
                        // range.
                        if (endDate >= startDate)
                        {
                            bool? result = m_uiDialogService.ShowDialog(Strings.ValidationErrors, warningMessage);
                            if (result.HasValue && result.Value)
                            {
                                orderedEffectiveDateList[i].EndDate = orderedEffectiveDateList[j].StartDate.AddDays(-1);
                                break;
                            }
                            else
                            {
                                canOverlap = true;
                            }
                        }

                        if (canOverlap)
                        {
                            errorMessages.AppendFormat(Strings.EffectiveDatesOverlap, (i + 1).ToString(), (j + 1).ToString());
                            errorMessages.AppendLine();
                            break;
                        }
                    }
                }
            }

            if (CurrentClientDiscount.SelectedDiscount != null)
            {
                // Company duplicates are counted for this client, discount and company. A count
                // above zero is an error when adding, or when an edit changed the name or the
                // company, or the snapshot had no company.
                if (((ClientCompanyDiscount)CurrentClientDiscount).Company != null)
                {
                    int total;
                    total = GarbeLia.CustomRemoteDataAccess.GetClientDiscountCount(CurrentClientDiscount.ClientID, CurrentClientDiscount.SelectedDiscount.DiscountID, ((ClientCompanyDiscount)CurrentClientDiscount).Company.CompanyID, m_sConnectionString);
                    //if the discount already exist and we are not editing, don't allow us to save it at all
                    if ((m_bAddDiscount || (!m_bAddDiscount && ((m_originalClientDiscount.SelectedDiscount.DiscountName != CurrentClientDiscount.SelectedDiscount.DiscountName) || m_originalClientDiscount.Company == null || m_originalClientDiscount.Company.CompanyID != ((ClientCompanyDiscount)CurrentClientDiscount).Company.CompanyID))) && total > 0)
                    {
                        errorMessages.AppendLine("This discount is already assigned to this client and company combination.");
                    }
                }
                else
                {
                    // isAssigned means the same discount is being moved from a company onto the
                    // whole client.
                    bool isAssigned = false;
                    if (m_originalClientDiscount != null && m_originalClientDiscount.SelectedDiscount != null)
                    {
                        isAssigned = ((m_originalClientDiscount.SelectedDiscount.DiscountID == CurrentClientDiscount.SelectedDiscount.DiscountID) && (m_originalClientDiscount.Company != null));
                    }

                    int total;
                    total = GarbeLia.CustomRemoteDataAccess.GetClientDiscountCount(CurrentClientDiscount.ClientID, CurrentClientDiscount.SelectedDiscount.DiscountID, Guid.Empty, m_sConnectionString);
                    // The client-wide duplicate error applies only in client mode. It needs a
                    // client-level count above zero together with an add, a changed name or a move
                    // from a company.
                    if (ApplyToClient)
                    {
                        if ((m_bAddDiscount || (!m_bAddDiscount && ((m_originalClientDiscount.SelectedDiscount.DiscountName != CurrentClientDiscount.SelectedDiscount.DiscountName) || (!m_bAddDiscount && isAssigned)))) && total > 0)
                        {
                            errorMessages.AppendLine("This discount is already assigned to this client.");
                        }
                    }
                }
            }

            // UsePresetDiscount comes from the base class. When it is on, a preset must be chosen.
            if (UsePresetDiscount && CurrentClientDiscount.SelectedPresetDiscount == null)
            {
                errorMessages.AppendLine("Preset discount must be selected.");
            }

            if (ApplyToCompany && ((ClientCompanyDiscount)CurrentClientDiscount).Company == null)
            {
                errorMessages.AppendLine("A company must be selected.");
            }
        }
        
        /// <summary>
        /// Saves only when ValidateDiscountData succeeds. saveResult turns true as soon as
        /// SaveClientDiscount succeeds, so an exception in the later deletes, backups or logs still
        /// shows the error dialog but returns true.
        /// </summary>
        protected override bool SaveDiscountDetail()
        {
            bool saveResult = false;
            if (ValidateDiscountData())
            {
                try
                {
                    // Client-wide save path. If the snapshot was a company discount, its
                    // SelectedDiscount is nulled before the save, and del is kept to put it back.
                    if (m_bApplyToClient)
                    {
                        //we need to remove the selected discount from any company stuff so that we do not have duplciates
                        var del = m_originalClientDiscount.SelectedDiscount;
                        if (m_originalClientDiscount.Company != null)
                        {
                            m_originalClientDiscount.SelectedDiscount = null;
                        }
                        if (GarbeLia.CustomRemoteDataAccess.SaveClientDiscount(CurrentClientDiscount, m_originalClientDiscount, m_gUserID, m_sConnectionString))
                        {
                            IsDirty = false;
                            saveResult = true;
                            // The old company record is removed by its ClientCompanyDiscountID
                            // only after the client-wide save has succeeded.
                            if (m_originalClientDiscount.Company != null)
                            {
                                //then delete this record from some table.  this way we can back it up for history
                                GarbeLia.CustomRemoteDataAccess.DeleteClientDiscount(m_originalClientDiscount.ClientCompanyDiscountID, m_sConnectionString);
                            }
                            // Process the deletions last.
                            foreach (ClientDiscountEffectiveDate item in m_originalClientDiscount.EffectiveDates)
                            {
                                // Dates in the original but absent from the current list were
                                // removed by the user. Each is backed up after the main save.
                                // The original holds copies, so dates are matched by start date.
                                if (!CurrentClientDiscount.EffectiveDates.Any(d => d.StartDate == item.StartDate))
                                {
                                    GarbeLia.CustomRemoteDataAccess.BackupClientDiscountEffectiveDate(item, m_originalClientDiscount, m_sConnectionString);
                                }
                            }

                            // A fresh clone of the saved discount becomes the new snapshot, so the
                            // next save compares against what was just stored.
                            m_originalClientDiscount = ((ClientCompanyDiscount)CurrentClientDiscount).Clone();
                        }
                        else
                        {
                            // A failed save puts the discount back on the snapshot, so a retry
                            // sees the same original.
                            m_originalClientDiscount.SelectedDiscount = del;
                        }
                    }
                    else
                    {
                        // A new company record gets its ID before the save, so it has an identity
                        // from its first write.
                        if (((ClientCompanyDiscount)CurrentClientDiscount).ClientCompanyDiscountID == Guid.Empty)
                        {
                            ((ClientCompanyDiscount)CurrentClientDiscount).ClientCompanyDiscountID = Guid.NewGuid();
                        }
                        // Company save path. It deletes a client-wide record the discount was
                        // moved from, backs up removed dates and writes audit entries; only this
                        // path writes audit entries.
                        if (GarbeLia.CustomRemoteDataAccess.SaveClientDiscount((ClientCompanyDiscount)CurrentClientDiscount, m_originalClientDiscount, m_gUserID, m_sConnectionString))
                        {
                            IsDirty = false;
                            saveResult = true;
                            //if the original clm does not have a company but does have a clm then we must delete it
                            if (m_originalClientDiscount.Company == null && m_originalClientDiscount.SelectedDiscount != null)
                            {
                                //delete cld
                                GarbeLia.CustomRemoteDataAccess.DeleteClientDiscount(m_originalClientDiscount.ClientID, m_originalClientDiscount.SelectedDiscount.DiscountID, m_sConnectionString);
                            }

                            // Process the deletions last.
                            foreach (ClientDiscountEffectiveDate item in m_originalClientDiscount.EffectiveDates)
                            {
                                if (!CurrentClientDiscount.EffectiveDates.Any(d => d.StartDate == item.StartDate))
                                {
                                    GarbeLia.CustomRemoteDataAccess.BackupClientDiscountEffectiveDate(item, m_originalClientDiscount, m_sConnectionString);
                                }
                            }

                            //now log each deleted effective date to the audit log
                            List<DiscountEditorAuditLog> logs = new List<DiscountEditorAuditLog>();
                            // This writes one Deleted entry for each date in the original
                            // snapshot that was removed above.
                            foreach (ClientDiscountEffectiveDate item in m_originalClientDiscount.EffectiveDates)
                            {
                                // Matched by start date, the same way as in the backup loop above,
                                // so both loops handle the same set of removed dates.
                                if (CurrentClientDiscount.EffectiveDates.Any(d => d.StartDate == item.StartDate))
                                    continue;
                                // The percent is rounded to four places away from zero, so
                                // 12.34565 is written as 12.3457. An open-ended DateTime.MaxValue
                                // end is left blank.
                                DiscountEditorAuditLog log = new DiscountEditorAuditLog()
                                {
                                    Action = AuditLogStatus.Delete,
                                    UserID = m_gUserID,
                                    ClientID = m_originalClientDiscount.ClientID,
                                    DiscountID = m_originalClientDiscount.SelectedDiscount.DiscountID,
                                    Description = string.Format("Record Deleted, {0}: {1} - {2}", Math.Round(item.Percent, 4, MidpointRounding.AwayFromZero), item.StartDate.ToString("M/dd/yyyy"), item.EndDate == DateTime.MaxValue ? "" : item.EndDate.ToString("M/dd/yyyy"))
                                };

                                logs.Add(log);
                            }

                            // The audit store is called only when at least one date was removed.
                            if (logs.Count > 0)
                            {
                                GarbeLia.CustomRemoteDataAccess.SaveDiscountEditorAuditLogs(logs, m_sConnectionString);
                            }

                            m_originalClientDiscount = ((ClientCompanyDiscount)CurrentClientDiscount).Clone();
                        }
                    }
                }
                catch (Exception ex)
                {
                    // Any exception in the save path is shown to the user in an Ok-only dialog
                    // rather than passed to the caller.
                    WPFWindowDialogViewModel oDialogViewModel = new WPFWindowDialogViewModel();
                    oDialogViewModel.PositiveButtonName = "Ok";
                    oDialogViewModel.ShowCancelButton = false;
                    oDialogViewModel.ShowNegativeButton = false;
                    oDialogViewModel.ShowPositiveButton = true;
                    oDialogViewModel.Text = "There was an error saving the data:" + Environment.NewLine + ex.Message;
                    m_uiDialogService.ShowDialog("Error", oDialogViewModel);
                }
            }
            return saveResult;
        }
        
        #endregion

        /// <summary>
        /// After the base handling, any change on a discount that has a company switches the editor
        /// to company mode. IsDirty is set only if the mode actually flips.
        /// </summary>
        protected override void ClientDiscountDataChanged(object sender, System.ComponentModel.PropertyChangedEventArgs e)
        {
            base.ClientDiscountDataChanged(sender, e);

            if (((ClientCompanyDiscount)CurrentClientDiscount).Company != null)
            {
                this.ApplyToCompany = true;
            }
        }
    }
}
