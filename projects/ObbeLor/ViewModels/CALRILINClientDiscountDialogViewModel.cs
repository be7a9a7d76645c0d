using System.Windows.Input;
using TormeVex.WPF;

namespace ObbeLor.ViewModels
{
    /// <summary>
    /// A custom view model class that takes the place of CALRILINClientDiscountViewModel so that
    /// it can be exposed properly to the outside world when this functionality is embedded
    /// into another application.
    /// </summary>
    public class CALRILINClientDiscountDialogViewModel
    {
        /// <summary>
        /// Event notifies the outside world that the contents of the dialog box should be closed.
        /// </summary>
        public event OnCloseEventHandler Close;

		/// <summary>
		/// This property is delegated to properly expose the CALRILINClientDiscountViewModel functionality.
		/// </summary>
		public CALRILINClientDiscountViewModel ClientDiscountViewModel { get; set; }

		/// <summary>
		/// This property is delegated to properly expose the ExitCommand.
		/// </summary>
		public ICommand ExitCommand { get; set; }

		/// <summary>
		/// This property is delegated to properly expose the database connection string necessary
		/// for the dialog box to function properly.
		/// </summary>
		public string ConnectionString { get; set; }

		/// <summary>
		/// This property is delegated to properly expose the userId necessary
		/// for the dialog box to function properly.
		/// </summary>
		public System.Guid UserID { get; set; }

		/// <summary>
		/// This property is delegated to properly expose whether or not the calling application permits
		/// the deletion of discounts from within this view.
		/// </summary>
		/// <value><c>true</c> if allow delete; otherwise, <c>false</c>.</value>
		public bool DiscountEditorAllowDelete { get; set; }

		/// <summary>
		/// This property is delegated to properly expose whether or not the calling application requires
		/// the ability to clear the audit log.
		/// </summary>
		/// <value><c>true</c> if clear audit log is allowed; otherwise, <c>false</c>.</value>
		public bool DiscountEditorClearLog { get; set; }

		/// <summary>
		/// The constructor for the class which will create an underlying CALRILINClientDiscountViewModel and an ExitCommand necessary
		/// to properly expose all of the CALRILINClientDiscountViewModel's functionality in a contained environment.
		/// </summary>
		/// <param name="connectionString">The database connection string used when the user wants to edit discounts (will connect to the server).</param>
		/// <param name="userID">The user ID.</param>
		public CALRILINClientDiscountDialogViewModel(string connectionString, System.Guid userID, bool readOnly, bool allowDelete, bool allowClearLog)
        {
            // The settings are stored here for the host application; the inner view model is given
            // only the connection, user and readOnly values.
            this.ConnectionString = connectionString;
            this.UserID = userID;
		    this.DiscountEditorAllowDelete = allowDelete;
            this.DiscountEditorClearLog = allowClearLog;
            this.ClientDiscountViewModel = new CALRILINClientDiscountViewModel(connectionString, userID, readOnly);
            // Exit only raises Close; closing the window is left to the host's handler.
            this.ExitCommand = new RelayCommand(this.Exit);
        }

        /// <summary>
        /// The OnClose event invoker.
        /// </summary>
        private void OnClose()
        {
            // The local copy guards against the handler being removed between the null check and
            // the call.
            OnCloseEventHandler handler = this.Close;
            if (handler != null)
                handler(this, new System.EventArgs());
        }

        /// <summary>
        /// The method that will take place when the user clicks the Exit button (will close the view).
        /// </summary>
        private void Exit()
        {
            this.OnClose();
        }
    }
}
