using System;
using System.ComponentModel;
using TormeVex.WPF;
using PrineDex;
using System.Windows.Data;
using System.Windows;
using GarbeLia;
using System.Collections.Generic;

namespace ObbeLor.ViewModels
{
    /// <summary>
    /// View model class for the Client list view.
    /// </summary>
    public class ClientListViewModel : BaseViewModel
    {
        /// <summary>
        /// Event raised whenever the client changes.
        /// </summary>
        public event ClientChangedEventHandler ClientChanged;

        /// <summary>
        /// Public, so other code can raise ClientChanged without a real selection change.
        /// </summary>
        public void OnClientChanged(ClientChangedEventArgs e)
        {
            ClientChangedEventHandler handler = ClientChanged;
            if (handler != null)
                handler(this, e);
        }
 
        private string m_sSearchText;
        private bool m_bIncludeInactive;
        private ICollectionView m_clients;
		private AlveVioClientList m_clientsSource;
        private AlveVioClient m_oSelectedClient;
        /// <summary>
        /// Connection string to the database that is currently being used.  Will be necessary
        /// in subsequent database calls for obtaining related data derived from this object.
        /// </summary>
        private string m_sConnectionString;



		public ClientListViewModel(string connectionString)
        {
            m_sConnectionString = connectionString;
            LoadClients();
        }

		/// <summary>
		/// Loads the clients.
		/// </summary>
		private void LoadClients()
		{
			m_clientsSource = new AlveVioClientList();
			List<AlveVioClient> myList = CustomRemoteDataAccess.GetClients(this.m_sConnectionString);
			m_clientsSource.AddRange(myList);
			// The default view is shared by every binding to m_clientsSource, so this filter
			// applies to all of them.
			m_clients = CollectionViewSource.GetDefaultView(m_clientsSource);
			m_clients.Filter = KeepClient;
		}





        /// <summary>
        /// Filter method for dynamically filtering entire client list based on
        /// user's changes to the text search or whether or not the inactive clients
        /// are included.
        /// </summary>
        /// <param name="o">Implicit parameter passed to read the underlying client data.</param>
        /// <returns>Bool indicating whether the specified client is to be included.</returns>
        private bool KeepClient(object o)
        {
            // Non-client items are kept when there is search text, but with no search text and
            // inactive clients excluded, client is dereferenced and must not be null.
            bool keep = true;
            AlveVioClient client = o as AlveVioClient;
            if (!string.IsNullOrEmpty(this.m_sSearchText))
            {
                if (client != null)
                {
                    // Normalize the client information the user is trying to search for since
                    // we want to perform a non case-sensitive check.
                    string upperString = this.m_sSearchText.ToUpper();

                    // Check whether the current client contains the same value as in the search box.
                    keep = (!string.IsNullOrEmpty(client.ClientName) && client.ClientName.ToUpper().Contains(upperString))||
                           (!string.IsNullOrEmpty(client.ClientNumber) && client.ClientNumber.ToUpper().Contains(upperString))||
                           (!string.IsNullOrEmpty(client.DeliveryPlant) && client.DeliveryPlant.ToUpper().Contains(upperString));

                    if (keep && !this.m_bIncludeInactive)
                    {
                        // Status 0 counts as active; any other value is hidden unless inactive
                        // clients are included.
                        keep = client.Status == 0;
                    }
                }
            }
            else
            {
                if (!this.m_bIncludeInactive)
                {
                    keep = client.Status == 0;
                }
            }
            return keep;
        }

        /// <summary>
        /// Return the list of clients for the list.
        /// </summary>
        public ICollectionView ClientsView
        {
            get
            {
                return m_clients;
            }
        }

        /// <summary>
        /// Get/sets the current search text used to filter the client list dynamically as the user types a search.
        /// </summary>
        public string SearchText
        {
            get
            {
                return m_sSearchText;
            }
            set
            {
                if (m_sSearchText != value)
                {
                    m_sSearchText = value;
                    OnPropertyChanged("SearchText");
                    // Refresh runs the filter again over every client on each change of the text.
                    this.ClientsView.Refresh();
                }
            }
        }

        /// <summary>
        /// Gets/sets whether inactive clients are to be included in the client list.
        /// </summary>
        public bool IncludeInactive
        {
            get
            {
                return m_bIncludeInactive;
            }
            set
            {
                if (m_bIncludeInactive != value)
                {
                    m_bIncludeInactive = value;
                    OnPropertyChanged("IncludeInactive");
                    this.ClientsView.Refresh();
                }
            }
        }

        /// <summary>
        /// Get/sets the currently selected client shown in the client list.
        /// </summary>
        public AlveVioClient SelectedClient
        {
            get
            {
                return m_oSelectedClient;
            }
            set
            {
                if (m_oSelectedClient != value)
                {
                    m_oSelectedClient = value;
                    OnPropertyChanged("SelectedClient");

                    // Notify anyone who's interested that the selected client has changed.
                    if (m_oSelectedClient != null)
                        this.OnClientChanged(new ClientChangedEventArgs() {ClientId=m_oSelectedClient.ClientID, ClientName=m_oSelectedClient.ClientName });
                }
            }
        }



    }

    /// <summary>
    /// Derived from EventArgs, this class is used to carry the 
    /// id and name of the newly selected client.
    /// </summary>
    public class ClientChangedEventArgs : EventArgs
    {
        public Guid ClientId { get; set; }
        public string ClientName { get; set; }
        public ClientChangedEventArgs()
		: base()
        {
        }
    };

}
