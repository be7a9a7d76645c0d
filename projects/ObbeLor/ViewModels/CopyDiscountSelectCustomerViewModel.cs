/*
 * Lets the user choose which clients will receive the copied discounts. LoadAllCustomers fills an
 * available list with every client except the source client, and Add and Remove move checked
 * wrappers between the available and selected lists. After each change, the selected clients are
 * written back to the shared CopyDiscountsInfo, which IsValidToAdvance checks and the copy step
 * reads. SearchText filters the available view through KeepClient.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.ComponentModel;
using System.Collections.ObjectModel;
using System.Windows;

using TormeVex;
using TormeVex.WPF;

using GarbeLia;

using PrineDex;

namespace ObbeLor.ViewModels
{
    internal class CopyDiscountSelectCustomerViewModel : ACopyDiscountViewModelBase
    {
        /// <summary>
        /// The commands are created once and both lists start empty. The views stay null until
        /// LoadAllCustomers sets AvailableCustomers, and until the first Add or Remove sets
        /// SelectedCustomers.
        /// </summary>
        public CopyDiscountSelectCustomerViewModel(CopyDiscountsInfo copyDiscountInfo)
        {
            m_oCopyDiscountsInfo = copyDiscountInfo;
            m_sConnectionString = copyDiscountInfo.ConnectionString;
            LoadAllCustomersCommand = new RelayCommand(LoadAllCustomers);
            AddCommand = new RelayCommand(Add, CanAdd);
            RemoveCommand = new RelayCommand(Remove, CanRemove);
            m_oSelectedCustomerSource = new ObservableCollection<SelectableItemWrapper<AlveVioClient>>();
            m_oCustomerSource = new ObservableCollection<SelectableItemWrapper<AlveVioClient>>();
        }

        #region Public Overrides

        /// <summary>
        /// Advancing is allowed only once at least one client has been moved to the selected list.
        /// </summary>
        public override bool IsValidToAdvance()
        {
            return (m_oCopyDiscountsInfo.SelectedClients.Count > 0);
        }

        public override void LoadStep()
        {
            base.LoadStep();
            this.SelectCustomerVisibility = Visibility.Collapsed;
            this.CancelVisibility = Visibility.Visible;
            this.BackVisibility = Visibility.Visible;
            this.CopyDiscountsVisibility = Visibility.Visible;
            this.SaveResultsVisibility = Visibility.Collapsed;
            this.CloseVisibility = Visibility.Collapsed;
        }

        #endregion // Public Overrides

        #region Private Method

        #region Routed Commands

        #region Do Search Command

        /// <summary>
        /// Filter predicate for the available view. An empty search keeps every client. Otherwise
        /// matching ignores case (both sides are upper-cased) and accepts a hit in the name, the
        /// number, or a non-empty delivery plant. For example, "ab" matches a client named "Cabot".
        /// </summary>
        private bool KeepClient(object o)
        {
            bool bKeep = true;

            if (string.IsNullOrEmpty( this.SearchText ) == false)
            {
                AlveVioClient client = (o as SelectableItemWrapper<AlveVioClient>).Item;
                if (client != null)
                {
                    string sSearchText = this.SearchText.ToUpper();
                    bKeep = ( client.ClientName.ToUpper().Contains(sSearchText)) ||
                                ( client.ClientNumber.ToUpper().Contains(sSearchText) ) ||
                                ((string.IsNullOrEmpty(client.DeliveryPlant) == false) && (client.DeliveryPlant.ToUpper().Contains(sSearchText) ) );
                }
            }

            return bKeep;
        }

        #endregion //Do Search Command

        #region LoadAllCustomersCommand

        /// <summary>
        /// Reloading replaces the available list and clears the selected one, together with
        /// SelectedClients in the shared info. The source customer is left out so
        /// it cannot be a copy target.
        /// </summary>
        private void LoadAllCustomers()
        {
            // A new collection is built on each load, so earlier wrappers and their check marks
            // are discarded.
            m_oCustomerSource = new ObservableCollection<SelectableItemWrapper<AlveVioClient>>();
            foreach (AlveVioClient client in CustomRemoteDataAccess.GetClients(this.m_sConnectionString))
            {
                if ( client.ClientID != m_oCopyDiscountsInfo.ClientID )
                {
                    SelectableItemWrapper<AlveVioClient> wrapper = new SelectableItemWrapper<AlveVioClient>();
                    wrapper.Item = client;
                    m_oCustomerSource.Add(wrapper);
                }
            }

            m_clients = System.Windows.Data.CollectionViewSource.GetDefaultView(m_oCustomerSource);
            m_oSelectedCustomerSource.Clear();
            // The selected list was just cleared, so SelectedClients becomes an empty list and
            // IsValidToAdvance returns false until clients are added again.
            this.m_oCopyDiscountsInfo.SelectedClients = m_oSelectedCustomerSource.Select(x => x.Item).ToList();

            OnPropertyChanged("AvailableCustomers");
            OnPropertyChanged("SelectedCustomers");
            // The filter is attached after the list is built, so the current SearchText applies as
            // soon as the list appears.
            m_clients.Filter = new Predicate<object>(KeepClient);
        }

        #endregion // LoadAllCustomersCommand

        #region AddCommand

        /// <summary>
        /// The Add button is enabled only while at least one available customer is checked.
        /// </summary>
        private bool CanAdd()
        {
            return (m_oCustomerSource.Any(x => x.IsSelected == true));
        }

        /// <summary>
        /// The loop walks backwards because items are removed while indexing; this keeps the
        /// indices still to be visited valid. As a result, moved clients are appended to the
        /// selected list in reverse order.
        /// </summary>
        private void Add()
        {
            for ( int index = m_oCustomerSource.Count - 1; index >= 0; index--)
            {
                SelectableItemWrapper<AlveVioClient> client = m_oCustomerSource[index];
                if ( client.IsSelected )
                {
                    // The moved wrapper keeps IsSelected set, so it shows as checked in the other
                    // list.
                    m_oSelectedCustomerSource.Add(client);
                    m_oCustomerSource.Remove(client);
                }
            }

            m_oSelectedClients = System.Windows.Data.CollectionViewSource.GetDefaultView(m_oSelectedCustomerSource);
            m_clients = System.Windows.Data.CollectionViewSource.GetDefaultView(m_oCustomerSource);
            // SelectedClients is replaced with a new list of the selected clients, not updated in
            // place.
            this.m_oCopyDiscountsInfo.SelectedClients = m_oSelectedCustomerSource.Select(x => x.Item).ToList();

            OnPropertyChanged("AvailableCustomers");
            OnPropertyChanged("SelectedCustomers");
        }

        #endregion //AddCommand

        #region RemoveCommand

        /// <summary>
        /// The Remove button is enabled only while at least one selected customer is checked.
        /// </summary>
        private bool CanRemove()
        {
            return (m_oSelectedCustomerSource.Any(x => x.IsSelected == true));
        }

        /// <summary>
        /// Mirrors Add and walks backwards for the same reason. Returned clients go to the end of
        /// the available list, not back to their earlier position.
        /// </summary>
        private void Remove()
        {
            for (int index = m_oSelectedCustomerSource.Count - 1; index >= 0; index--)
            {
                SelectableItemWrapper<AlveVioClient> client = m_oSelectedCustomerSource[index];
                if (client.IsSelected)
                {
                    m_oCustomerSource.Add(client);
                    m_oSelectedCustomerSource.Remove(client);
                }
            }

            m_oSelectedClients = System.Windows.Data.CollectionViewSource.GetDefaultView(m_oSelectedCustomerSource);
            m_clients = System.Windows.Data.CollectionViewSource.GetDefaultView(m_oCustomerSource);
            this.m_oCopyDiscountsInfo.SelectedClients = m_oSelectedCustomerSource.Select(x => x.Item).ToList();

            OnPropertyChanged("AvailableCustomers");
            OnPropertyChanged("SelectedCustomers");
        }

        #endregion //RemoveCommand

        #endregion // Routed Commands

        #endregion // Private Method

        #region Public Properties

        public override string Header
        {
            get
            {
                return "Select Customers";
            }
        }

        public override string Title
        {
            get
            {
                return "Select customers that should receive the selected discounts. " +
                    "If a customer does not already have a discount by the same name, it will be created. If a customer already has the selected " +
                    "discount, it will be overwritten. Effective date ranges for a discount will be overwritten if a matching date range is found; " +
                    "if not, a new effective date range will be added.";
            }
        }

        public ICollectionView AvailableCustomers
        {
            get { return m_clients; }
        }

        public ICollectionView SelectedCustomers
        {
            get { return m_oSelectedClients; }
        }

        private string m_sSearchText;
        /// <summary>
        /// Changing the text refreshes the available view so KeepClient runs again on every item.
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
                    // AvailableCustomers is null until LoadAllCustomers has run; the search
                    // is applied by the filter when the list is loaded.
                    if (AvailableCustomers != null)
                        AvailableCustomers.Refresh();
                }
            }
        }

        #region Add Command

        public System.Windows.Input.ICommand AddCommand
        {
            get;
            set;
        }

        #endregion // Add Command

        #region RemoveCommand

        public System.Windows.Input.ICommand RemoveCommand
        {
            get;
            set;
        }

        #endregion //RemoveCommand

        #region LoadAllCustomersCommand

        public System.Windows.Input.ICommand LoadAllCustomersCommand
        {
            get;
            set;
        }

        #endregion // LoadAllCustomersCommand

        #endregion // Public Properties

        #region Member Vars

        /// <summary>
        /// m_clients is the filtered view over m_oCustomerSource, and m_oSelectedClients is the
        /// view over m_oSelectedCustomerSource. The views are what the properties expose to the
        /// screen.
        /// </summary>
        ICollectionView m_clients;
        ICollectionView m_oSelectedClients;
        ObservableCollection<SelectableItemWrapper<AlveVioClient>> m_oCustomerSource;
        ObservableCollection<SelectableItemWrapper<AlveVioClient>> m_oSelectedCustomerSource;

        #endregion // Member Vars
    }
}
