/*
 * Defines discount, company and client-discount types used for binding and searching. Discount and
 * ClientCompanyDiscount notify bound views through PropertyChanged and offer Clone methods.
 * DiscountList removes entries by ID, and ClientCompanyDiscountList adds many items with one reset
 * notification. ClientCompanyDiscount.CurrentValue picks the percent to show from its current
 * effective date, a preset discount or its own percent. ClientDiscountSearchParam carries search
 * filters, and only its three status flags raise change notifications.
 */
using TormeVex;
using CommonLibrary;
using System;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.ComponentModel;
using System.Linq;

namespace PrineDex
{
    public class ClientCompanyDiscountInfo : TormeVex.DiscountInfo
    {
        /// <summary>
        /// This is a public field, not a property, so data binding and property reflection do not
        /// see it.
        /// </summary>
        public bool HasEffectiveDate;
    }

    /// <summary>
    /// DiscountName raises PropertyChanged, so bound views are told when it changes.
    /// </summary>
    public class Discount : INotifyPropertyChanged
    {
        public event PropertyChangedEventHandler PropertyChanged;
        private String m_sDiscountName;

        public Guid DiscountID { get; set; }

        public String DiscountName
        {
            get { return m_sDiscountName; }
            // The notification is raised on every assignment, even when the value is unchanged.
            set { m_sDiscountName = value; OnPropertyChanged("DiscountName"); }
        }
        public String Description { get; set; }

        public override String ToString()
        {
            return DiscountName;
        }

        // CALRILIN things
        public string BackOffice { get; set; }
        public PriceMethods PriceMethod { get; set; }
        
        /// <summary>
        /// This is an empty string for PriceMethods.None, and otherwise the enum's ToString, which
        /// is a number when the value isn't a defined member.
        /// </summary>
        public string PriceMethodString
        {
            get
            {
                string methodStr = string.Empty;

                if(PriceMethod != PriceMethods.None)
                {
                    methodStr = PriceMethod.ToString();
                }

                return methodStr;
            }
        }

        /// <summary>
        /// Copies the five property values into a new Discount. PropertyChanged subscribers stay
        /// with the original, and the DiscountName assignment raises the event on the copy before
        /// anyone can listen.
        /// </summary>
        public Discount Clone()
        {
            return new Discount()
            {
                DiscountID = this.DiscountID,
                DiscountName = this.DiscountName,
                Description = this.Description,
                //CALRILIN things
                BackOffice = this.BackOffice,
                PriceMethod = this.PriceMethod
            };
        }

        private void OnPropertyChanged(String propertyName)
        {
            PropertyChangedEventHandler handler = PropertyChanged;
            if (handler != null)
            {
                handler(this, new PropertyChangedEventArgs(propertyName));
            }
        }
    }

    public class DiscountList : List<Discount>
    {
        public DiscountList() : base() { }
        public DiscountList(int capacity) : base(capacity) { }
        public DiscountList(IEnumerable<Discount> collection) : base(collection) { }

        #region List CRUD for ClientCompanyDiscounts
        /// <summary>
        /// It walks from the end so RemoveAt does not shift items not yet visited. Every Discount
        /// with a matching ID is removed, and finding no match is not an error.
        /// </summary>
        public void RemoveByID(Guid ID)
        {
            for(int i = Count - 1; i >= 0; i--)
            {
                if (this[i].DiscountID.Equals(ID))
                    RemoveAt(i);
            }
        }
        #endregion
    }



    public class Company
    {
        public Guid CompanyID { get; set; }
        public String CompanyName { get; set; }

        //CALRILIN specific
        public String IntegrationID2 { get; set; }

        public bool IsDeleted { get; set; } = false;
    }

    /// <summary>
    /// Only Inactive, Current and Future raise PropertyChanged, and they do so on every assignment;
    /// changes to the other properties are not announced.
    /// </summary>
    public class ClientDiscountSearchParam : INotifyPropertyChanged
    {
        private bool m_bInactive;
        private bool m_bCurrent;
        private bool m_bFuture;

        public event PropertyChangedEventHandler PropertyChanged;

        public Guid ClientID { get; set; }

        public String DiscountName { get; set; }
        public String PresetDiscountName { get; set; }

        public DateTime? StartDate { get; set; }

        public DateTime? EndDate { get; set; }

        public String DateRangePreset { get; set; }

        public Company Company { get; set; }

        public Boolean IncludeDeletedRecords { get; set; }

        //CALRILIN specific - Items from the Discount class
        public String Description { get; set; }

        // CALRILIN things
        public string BackOffice { get; set; }
        public PriceMethods PriceMethod { get; set; }

        /// <summary>
        /// Default constructor
        /// </summary>
        public ClientDiscountSearchParam()
        {
            this.StartDate = null;
            this.EndDate = null;
        }

        public bool Inactive
        {
            get { return this.m_bInactive; }
            set { this.m_bInactive = value; this.PropertyChanged?.Invoke(this, new PropertyChangedEventArgs("Inactive")); }
        }

        public bool Current
        {
            get { return this.m_bCurrent; }
            set { this.m_bCurrent = value; this.PropertyChanged?.Invoke(this, new PropertyChangedEventArgs("Current")); }
        }

        public bool Future
        {
            get { return this.m_bFuture; }
            set { this.m_bFuture = value; this.PropertyChanged?.Invoke(this, new PropertyChangedEventArgs("Future")); }
        }
    }

    /// <summary>
    /// Extends ClientDiscountDetail with a company, an ID, a deleted state and a current effective
    /// date; OnPropertyChanged and the discount members used below come from the base class.
    /// </summary>
    public class ClientCompanyDiscount : ClientDiscountDetail
    {
        #region Class Members

        private ClientDiscountEffectiveDate m_oCurrentClientDiscountEffectiveDate;
        private Guid m_gClientCompanyDiscountID;
        private Company m_oCompany;
        private bool m_bDeleted;

        #endregion

        #region Properties

        public Company Company
        {
            get { return m_oCompany; }
            set
            {
                // This is a reference comparison, since Company does not overload !=, so assigning
                // an equal but distinct Company object still raises the change.
                if (m_oCompany != value)
                {
                    m_oCompany = value;
                    OnPropertyChanged("Company");
                }
            }
        }

        public Guid ClientCompanyDiscountID
        {
            get { return m_gClientCompanyDiscountID; }
            set
            {
                if (m_gClientCompanyDiscountID != value)
                {
                    m_gClientCompanyDiscountID = value;
                    OnPropertyChanged("ClientCompanyDiscountID");
                }
            }
        }

        /// <summary>
        /// Raises the change with the names "Deleted" and "IsDeleted", so a binding to IsDeleted
        /// updates.
        /// </summary>
        public bool IsDeleted
        {
            get { return m_bDeleted; }
            set
            {
                if (m_bDeleted != value)
                {
                    m_bDeleted = value;
                    OnPropertyChanged("Deleted");
                    OnPropertyChanged("IsDeleted");
                }
            }
        }

        public Guid DeletedClients2DiscountsID { get; set; }

        /// <summary>
        /// The getter returns the field in both branches, null included, and the setter raises no
        /// change notification, unlike Company, ClientCompanyDiscountID and IsDeleted.
        /// </summary>
        public ClientDiscountEffectiveDate CurrentClientDiscountEffectiveDate
        {
            get
            {
                if (m_oCurrentClientDiscountEffectiveDate != null)
                    return m_oCurrentClientDiscountEffectiveDate;
                else
                    return null;
            }
            set { m_oCurrentClientDiscountEffectiveDate = value; }
        }


        /// <summary>
        /// Takes the first source available: the current effective date's preset percent, then that
        /// date's Percent, then the selected preset's percent, then DiscountPercent. Example: a
        /// current effective date with no preset and Percent 12.5 yields 12.5 whatever
        /// SelectedPresetDiscount holds. It raises no change notification of its own.
        /// </summary>
        public float CurrentValue
        {
            get
            {
                if ((m_oCurrentClientDiscountEffectiveDate != null) && (m_oCurrentClientDiscountEffectiveDate.PresetDiscount != null))
                    return m_oCurrentClientDiscountEffectiveDate.PresetDiscount.DiscountPercent;
                else if (m_oCurrentClientDiscountEffectiveDate != null)
                    return m_oCurrentClientDiscountEffectiveDate.Percent;
                else if (this.SelectedPresetDiscount != null)
                    return this.SelectedPresetDiscount.DiscountPercent;
                else
                    return this.DiscountPercent;
            }
        }

        #endregion

        #region Methods

        /// <summary>
        /// SelectedDiscount, SelectedPresetDiscount, Company and CurrentClientDiscountEffectiveDate
        /// are assigned by reference, so the clone's current effective date is the source's object,
        /// not one of the date copies made below.
        /// </summary>
        public ClientCompanyDiscount Clone()
        {
            ClientCompanyDiscount oClientCompanyDiscount = new ClientCompanyDiscount()
            {
                SelectedDiscount = this.SelectedDiscount,
                SelectedPresetDiscount = this.SelectedPresetDiscount,
                ClientID = this.ClientID,
                DiscountPercent = this.DiscountPercent,
                ClientCompanyDiscountID = this.ClientCompanyDiscountID,
                Company = this.Company,
                CurrentClientDiscountEffectiveDate = this.CurrentClientDiscountEffectiveDate,
                IsDeleted = this.IsDeleted,
                DeletedClients2DiscountsID = this.DeletedClients2DiscountsID
            };

            // Each effective date gets a new object with its fields copied, so editing those
            // fields on the clone leaves the source's dates as they were; the PresetDiscount
            // inside each copy is still the same object.
            foreach (ClientDiscountEffectiveDate oClientDiscountEffectiveDate in this.EffectiveDates)
            {
                ClientDiscountEffectiveDate temp = new ClientDiscountEffectiveDate();
                temp.ClientID = oClientDiscountEffectiveDate.ClientID;
                temp.DiscountID = oClientDiscountEffectiveDate.DiscountID;
                temp.EndDate = oClientDiscountEffectiveDate.EndDate;
                temp.IsSelected = oClientDiscountEffectiveDate.IsSelected;
                temp.LastUpdated = oClientDiscountEffectiveDate.LastUpdated;
                temp.Percent = oClientDiscountEffectiveDate.Percent;
                temp.PresetDiscount = oClientDiscountEffectiveDate.PresetDiscount;
                temp.PresetDiscountID = oClientDiscountEffectiveDate.PresetDiscountID;
                temp.StartDate = oClientDiscountEffectiveDate.StartDate;

                oClientCompanyDiscount.EffectiveDates.Add(temp);
            }

            return oClientCompanyDiscount;
        }
        #endregion
    }

    public class ClientCompanyDiscountList : ObservableCollection<ClientCompanyDiscount>
    {
        /// <summary>
        /// It adds through the protected Items list, which raises no per-item notifications, then
        /// raises one Reset so listeners refresh once. A null list does nothing, and an empty one
        /// still raises Reset.
        /// </summary>
        public void AddRange(ClientCompanyDiscountList listToAdd)
        {
            if (listToAdd != null)
            {
                foreach (ClientCompanyDiscount item in listToAdd)
                {
                    Items.Add(item);
                }
                OnCollectionChanged(
                    new System.Collections.Specialized.NotifyCollectionChangedEventArgs(
                        System.Collections.Specialized.NotifyCollectionChangedAction.Reset));
            }
        }
    }
}
