/*
 * Holds the values a user picks in the discount wizard: a discount, an optional preset, a client,
 * a percent and a list of effective dates. Each setter stores the value and raises PropertyChanged
 * only when it differs from the current one, so bound controls refresh. Choosing a preset with a
 * non-empty ID also overwrites DiscountPercent with the preset's percent. Clone builds a new
 * instance with the same values and its own EffectiveDates collection, and the list class groups
 * instances for saving.
 */
using System;
using System.Collections.ObjectModel;
using System.ComponentModel;
using TormeVex;

namespace PrineDex
{
    /// <summary>
    /// Used for displaying discount when in discount wizard
    /// </summary>
    public class ClientDiscountDetail : INotifyPropertyChanged
    {
        public ClientDiscountDetail()
        {
            // EffectiveDates starts empty here, so ClearDates and Clone can use it at once; the
            // public setter can still replace it, and a null there would make both of them throw.
            EffectiveDates = new ObservableCollection<ClientDiscountEffectiveDate>();
        }

        #region Private Variable

        private Discount m_selectedDiscount;
        private PresetDiscount m_selectedPresetDiscount;
        private Guid m_clientId;
        private float m_discountPercent;
        #endregion

        #region Properties

        public Discount SelectedDiscount
        {
            get { return m_selectedDiscount; }
            set
            {
                if (m_selectedDiscount != value)
                {
                    m_selectedDiscount = value;
                    OnPropertyChanged("SelectedDiscount");
                }
            }
        }
        public PresetDiscount SelectedPresetDiscount
        {
            get { return m_selectedPresetDiscount; }
            set
            {
                if (m_selectedPresetDiscount != value)
                {
                    m_selectedPresetDiscount = value;
                    // A null preset, or one with an empty ID, leaves DiscountPercent as it was.
                    // Because DiscountPercent is set first, its PropertyChanged fires before the
                    // one for SelectedPresetDiscount.
                    if (value != null && value.PresetDiscountID != Guid.Empty)
                        DiscountPercent = value.DiscountPercent;
                    OnPropertyChanged("SelectedPresetDiscount");
                }
            }
        }
        public Guid ClientID
        {
            get { return m_clientId; }
            set
            {
                if (m_clientId != value)
                {
                    m_clientId = value;
                    OnPropertyChanged("ClientID");
                }
            }
        }
        public float DiscountPercent
        {
            get { return m_discountPercent; }
            set
            {
                if (m_discountPercent != value)
                {
                    m_discountPercent = value;
                    OnPropertyChanged("DiscountPercent");
                }
            }
        }
        public ObservableCollection<ClientDiscountEffectiveDate> EffectiveDates { get; set; }

        #endregion

        #region Methods
        public void ClearDates()
        {
            EffectiveDates.Clear();
        }
        public ClientDiscountDetail Clone()
        {
            // The initializer sets SelectedPresetDiscount before DiscountPercent, so the preset's
            // percent is applied first and then replaced by this instance's own percent. For
            // example, a preset at 10 with DiscountPercent edited to 12 gives a clone at 12.
            ClientDiscountDetail clone = new ClientDiscountDetail
            {
                SelectedDiscount = this.SelectedDiscount,
                SelectedPresetDiscount = this.SelectedPresetDiscount,
                ClientID = this.ClientID,
                DiscountPercent = this.DiscountPercent
            };
            // The clone gets a new collection, so adding or removing dates on one instance does
            // not change the other's list.
            foreach (var x in this.EffectiveDates)
            { 
                clone.EffectiveDates.Add(x);
            }
            return clone;
        }
        #endregion

        #region INotifyPropertyChanged

        /// <summary>
        /// Raised through INotifyPropertyChanged so bindings are told when a property changes.
        /// </summary>
        public event PropertyChangedEventHandler PropertyChanged;
        protected void OnPropertyChanged(string propertyName)
        {
            if (this.PropertyChanged != null)
                this.PropertyChanged(this, new PropertyChangedEventArgs(propertyName));
        }
        #endregion
    }
    /// <summary>
    /// Mainly used when saving details in list format
    /// </summary>
    public class ClientDiscountDetailList : ObservableCollection<ClientDiscountDetail>
    {
    }
}
