using System.Windows;
using PrineDex;

namespace ObbeLor.ViewModels
{
	public class CALRILINClientDiscountViewModel
	{
		private string m_sConnectionString;

		public ClientListViewModel ClientListVM { get; set; }

		public CALRILINDiscountListViewModel DiscountListVM { get; set; }

		public CALRILINDiscountDetailViewModel DiscountDetailVM { get; set; }

		/// <summary>
		/// The constructor for the class which will create the needed
		/// ClientListViewModel, DiscountListViewModel, and DiscountDetailViewModel needed for the view to supply the
		/// functionality needed for the user to work with the discounts for the clients.
		/// </summary>
		/// <param name="connectionString">The connection string used for this application to gain proper rights so that this application can
		/// properly do a Select against the database.</param>
		/// <param name="userID">The user id for the current user of the application.</param>
		/// <param name="readOnly">Whether the discounts are shown read only.</param>
		public CALRILINClientDiscountViewModel(string connectionString, System.Guid userID, bool readOnly)
		{
			// Kept for later company lookups when the selected client changes.
			this.m_sConnectionString = connectionString;

			// Create the client list view model.
			this.ClientListVM = new ClientListViewModel(connectionString);
			// Subscribing in the constructor means selection changes are handled for the whole
			// life of the object; nothing shown ever unsubscribes.
			this.ClientListVM.ClientChanged +=
				new ClientChangedEventHandler(this.ClientChanged);

			// Creat an empty discount list view model.
			this.DiscountListVM = new CALRILINDiscountListViewModel(connectionString, userID);
			this.DiscountListVM.ReadOnly = readOnly;
			this.DiscountListVM.ClientDiscountChanged +=
				new ClientDiscountChangedEventHandler(this.ClientDiscountChange);

			//create an empty discount detail view model.
			this.DiscountDetailVM = new CALRILINDiscountDetailViewModel(connectionString, userID);
			this.DiscountDetailVM.ReadOnly = readOnly;
			// The detail toolbar is hidden in this combined view.
			this.DiscountDetailVM.ShowToolbarButton = Visibility.Collapsed;
			this.DiscountDetailVM.DiscountSaved += new DiscountSavedEventHandler(this.DiscountSaved);
		}

		/// <summary>
		/// Event handler to be called when the selected client changes.
		/// </summary>
		/// <param name="sender">The object that originated the event.</param>
		/// <param name="e">The new selected client id and name.</param>
		private void ClientChanged(object sender, ClientChangedEventArgs e)
		{
			this.DiscountListVM.ClientName = e.ClientName;
			// Every client change resets the status filters to Current and Future with Inactive
			// off, discarding what the user had chosen.
			this.DiscountListVM.SearchParam.Current = true;
			this.DiscountListVM.SearchParam.Future = true;
			this.DiscountListVM.SearchParam.Inactive = false;
			this.DiscountListVM.LoadDiscountsForClient(e.ClientId);
			// The company list loads after the discounts, so for a short time the new client's
			// discounts sit beside the previous client's companies.
			this.DiscountListVM.ClientCompanyList = GarbeLia.CustomRemoteDataAccess.GetCompanyList(e.ClientId, this.m_sConnectionString);
		}

		/// <summary>
		/// Event handler to be called when the selected discount for the selected client has changed.
		/// </summary>
		/// <param name="sender">Object which triggered the event.</param>
		/// <param name="e">Event arguments object containing new data for the event.</param>
		private void ClientDiscountChange(object sender, ClientDiscountChangedEventArgs e)
		{
			// A failure to load the detail is shown to the user, and the detail still on
			// screen is disabled until another discount loads.
			try
			{
				// Change the data displayed in the discount detail view by loading
				// the discount detail view model with the newly selected discount.
				this.DiscountDetailVM.LoadDiscountDetail(e.ClientDiscount);
			}
			catch (System.Exception ex)
			{
				string sMsg = ex.Message;
				this.DiscountDetailVM.DiscountDetailEnabled = false;
				MessageBox.Show(sMsg);
			}
		}

		/// <summary>
		/// Event handler to be called when a discount has changed.
		/// </summary>
		/// <param name="sender">Object which triggered the event.</param>
		/// <param name="e">Event arguments object containing new data for the event.</param>
		private void DiscountSaved(object sender, DiscountSavedEventArgs e)
		{
			// Saved discounts are merged back into the list only while a client is selected.
			if (this.ClientListVM.SelectedClient != null)
			{
				this.DiscountListVM.UpdateSavedDiscount((ClientCompanyDiscount)e.SavedClientDiscount, e.NewRecord);
			}
		}
	}
}
