/*
 * Manages a user's saved favorites, each holding a configured line item master, in one of several
 * modes chosen by an Initialized call made before the window is shown: browsing the list, adding,
 * editing or saving a copy. On Loaded, SetAllControlsText and UIUpdateOnUserAction read the mode
 * in m_UserAction, place either the list control or the single-favorite display in
 * UserControlPanel, and set panel visibility and button states. List-mode toolbar actions open a
 * nested modal instance of this same window and refresh the list when the child reports
 * SaveFavoriteCompleted. Saving runs through ValidateBeforeSaveFavorite, from the Save button or
 * from the closing prompt, and every read or write goes to the SQL data access for manufacturer
 * users and to the remote or local data access for everyone else.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using System.Drawing;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Input;
using System.Windows.Media.Animation;
using ZALDETIA;
using ZALDETIA.ApplicationObject;
using ZALDETIA.CallOldParadigm;
using ZALDETIA.CentralizedContacts;
using TormeVex;
using TormeVex.Quotation;
using ZALDETIA.CommonUI;
using ZALDETIA.ErrorHandler;
using ZALDETIA.GeneralUI;
using ZALDETIA.Interop;
using WeltaRia;
using WeltaRia.ProgrammingPoints;
using ZALDETIA.PKTesting;
using ZALDETIA.SpecialOrder;
using ZALDETIA.UpdatePK;

namespace WeltaRia
{
    /// <summary>
    /// Interaction logic for FavoritesWindows.xaml
    /// </summary>
    public partial class FavoritesWindows : TormeVex.WPFWindowWrapper, IDisposable
    {
        /// <summary>
        /// Matches the WPF SelectionChanged signature so the list control's selection event can be
        /// forwarded to this window.
        /// </summary>
        public delegate void MyFavoritesUserControlEventHandlerWPF(object sender, SelectionChangedEventArgs e);

        /// <summary>
        /// Windows Forms owner handed on to every nested favorites window, the client picker chain
        /// and the product knowledge update, so their dialogs stay modal over the same parent.
        /// </summary>
        private System.Windows.Forms.Form m_ParentForm { get; set; }

        private clsApplicationObject m_oAppObject;
        /// <summary>
        /// Single-favorite display used in the add, edit and save modes; it is initialized again
        /// after the unit is configured so it shows the new line item master.
        /// </summary>
        private FavoriteDisplayControl m_FavoriteProductView;
        private AProgrammingPoints m_oProgrammingPoints;
        /// <summary>
        /// List control shown in list mode and in overwrite mode; its selection drives the Copy and
        /// Edit buttons and picks the favorite that an overwrite replaces.
        /// </summary>
        private FavoriteListDisplayControl m_ListFavoriteProductView;
        /// <summary>
        /// Replaced by the favorite passed to InitializedAddFavorite, InitializedEditFavorite or
        /// InitializedSaveFavorite; list mode keeps the instance built in the constructor.
        /// </summary>
        private Favorite m_oFavorite;
        private Favorites m_oFavoriteList;
        /// <summary>
        /// Current mode; the Save as and Overwrite radio buttons can switch it between SaveFavorite
        /// and UpdateFavorite after the window has loaded.
        /// </summary>
        private FavoriteActions m_UserAction;
        private int m_iFavoriteCount;
        private int m_iMaxFavorite;
        private List<Guid> m_UserClients;
        /// <summary>
        /// Max minus current count, set in GetFavoriteCountInformation; a value of zero or below
        /// means the limit is reached and saving turns into an overwrite. For example, a max of 20
        /// with 20 saved gives 0.
        /// </summary>
        private int m_iAvalilableFavorites;
        /// <summary>
        /// When true, non-manufacturer users read counts and lists from the local store instead of
        /// the remote one; only InitializedMyFavorite sets it.
        /// </summary>
        private bool m_IsLocalDataUpTodate;

        /// <summary>
        /// Becomes true only after a save passes validation; the parent window reads it after
        /// ShowDialog returns to decide whether to rebuild its own list.
        /// </summary>
        public bool SaveFavoriteCompleted { get; set; }
        /// <summary>
        /// Holds the result of the last unit configuration; true counts as an unsaved change in
        /// CloseFormValidation.
        /// </summary>
        private bool m_IsUserModifyItem { get; set; }
        /// <summary>
        /// Set as soon as SaveFavorite starts, which stops the unsaved-changes prompt from
        /// appearing when the window then closes.
        /// </summary>
        private bool m_IsFavoriteSaved { get; set; }

        /// <summary>
        /// Builds both child controls and subscribes to the list selection before any Initialized
        /// call; neither control is placed in the panel until UIUpdateOnUserAction runs on Loaded.
        /// </summary>
        public FavoritesWindows(clsApplicationObject appObject, AProgrammingPoints programmingPoint, System.Windows.Forms.Form parentForm)
        {
            InitializeComponent();

            m_ListFavoriteProductView = new FavoriteListDisplayControl();
            m_ListFavoriteProductView.MyFavoriteSelected += new MyFavoritesUserControlEventHandlerWPF(m_ListFavoriteProductView_MyFavoriteSelected);

            m_FavoriteProductView = new FavoriteDisplayControl();
            m_oFavorite = new TormeVex.Favorite();
            m_oFavoriteList = new Favorites();
            m_oAppObject = appObject;
            m_oProgrammingPoints = programmingPoint;

            this.SetIconFromWinFormsIcon(appObject.AppConfig.ApplicationIconActual);
            SaveFavoriteCompleted = false;

            m_ParentForm = parentForm;
            m_UserClients = new List<Guid>();

            m_IsUserModifyItem = false;
            m_IsFavoriteSaved = false;
        }

        /// <summary>
        /// Forcing a collection is all Dispose does; implementing IDisposable lets the callers
        /// below wrap each nested window in a using block.
        /// </summary>
        public void Dispose()
        {
            GC.Collect();
        }

        /// <summary>
        /// In list mode, Copy and Edit act on one favorite, so they are disabled while more than
        /// one row is selected and enabled for zero or one.
        /// </summary>
        void m_ListFavoriteProductView_MyFavoriteSelected(object sender, System.Windows.Controls.SelectionChangedEventArgs e)
        {
            if (m_UserAction == FavoriteActions.MyFavorites)
            {
                if (m_ListFavoriteProductView.lvLineItems.SelectedItems.Count > 1)
                {
                    btnCopy.IsEnabled = false;
                    btnEdit.IsEnabled = false;
                }
                else
                {
                    btnCopy.IsEnabled = true;
                    btnEdit.IsEnabled = true;
                }
            }

            // In overwrite mode the selected row's name is copied into the name box, so saving
            // reuses the name of the favorite being replaced, which IsFavoriteNameUnique then
            // accepts without a lookup.
            if (m_UserAction == FavoriteActions.UpdateFavorite)
            {
                if (m_ListFavoriteProductView.lvLineItems.SelectedItem != null)
                {
                    Favorite oFavorite = (Favorite)m_ListFavoriteProductView.lvLineItems.SelectedItem;
                    txtName.Text = oFavorite.Name;
                }
            }
        }

        /// <summary>
        /// Fills every label and tooltip from resources, formatting the tooltips with the
        /// configured singular name for a favorite.
        /// </summary>
        private void SetAllControlsText()
        {
            lblNew.Content = BraberenQuoteControlsResources.Strings.NewShortcutKey;
            btnAdd.ToolTip = string.Format(BraberenQuoteControlsResources.Strings.AddANewFavorite, m_oAppObject.AppConfig.MyFavoritesNameSingular);
            lblCopy.Content = BraberenQuoteControlsResources.Strings.CopyShortcutKey;
            btnCopy.ToolTip = string.Format(BraberenQuoteControlsResources.Strings.CopyAnExistingFavorite, m_oAppObject.AppConfig.MyFavoritesNameSingular);
            lblEdit.Content = BraberenQuoteControlsResources.Strings.EditShortcutKey;
            btnEdit.ToolTip = string.Format(BraberenQuoteControlsResources.Strings.EditAnExistingFavorite, m_oAppObject.AppConfig.MyFavoritesNameSingular);
            lblDelete.Content = BraberenQuoteControlsResources.Strings.DeleteShortcutKey;
            btnDelete.ToolTip = string.Format(BraberenQuoteControlsResources.Strings.DeleteAnExistingFavorite, m_oAppObject.AppConfig.MyFavoritesNameSingular);
            lblUpdate.Content = BraberenQuoteControlsResources.Strings.UpdateShortcutkey;
            btnUpdate.ToolTip = string.Format(BraberenQuoteControlsResources.Strings.UpdateAnExistingFavorite, m_oAppObject.AppConfig.MyFavoritesNameSingular);
            radSaveAs.Content = BraberenQuoteControlsResources.Strings.SaveAs;
            radOverwrite.Content = BraberenQuoteControlsResources.Strings.Overwrite;
            btnConfigureUnit.Content = BraberenQuoteControlsResources.Strings.ConfigurUnit;
            btnConfigureUnit.ToolTip = string.Format(BraberenQuoteControlsResources.Strings.ConfigureTheUnitForYourFavorite, m_oAppObject.AppConfig.MyFavoritesNameSingular);
            btnSave.Content = BraberenQuoteControlsResources.Strings.SaveShortcutKey;

            // List mode edits nothing, so the cancel button reads as close there and as cancel in
            // every other mode.
            if (m_UserAction == FavoriteActions.MyFavorites)
            {
                btnCancel.Content = BraberenQuoteControlsResources.Strings.CloseShortcutKey;
            }
            else
            {
                btnCancel.Content = BraberenQuoteControlsResources.Strings.CancelShortcutKey;
            }

            lblName.Content = BraberenQuoteControlsResources.Strings.Name;
            lblClient.Content = string.Format(BraberenQuoteControlsResources.Strings.PrimaryClient, m_oAppObject.AppConfig.SystemNameClientSingular);

            
        }

        /// <summary>
        /// Puts the window in list mode and records whether local data is current; it must be
        /// called before the window is shown, since the layout is built on Loaded.
        /// </summary>
        public void InitializedMyFavorite(Guid userID, bool isLocalDateUpToDate)
        {
            m_UserAction = FavoriteActions.MyFavorites;
            m_IsLocalDataUpTodate = isLocalDateUpToDate;
        }

        /// <summary>
        /// Stamps the new favorite with the current user and that user's default client before the
        /// window is shown.
        /// </summary>
        public void InitializedAddFavorite(Favorite oFavorite)
        {
            oFavorite.UserAction = FavoriteActions.AddFavorite;
            m_UserAction = FavoriteActions.AddFavorite;
            m_oFavorite = oFavorite;
            m_oFavorite.UserID = m_oAppObject.User.UserID;
            m_oFavorite.ClientID = m_oAppObject.User.ClientDefaultID;

            // Manufacturer users get the client name back from the SQL data access; others get it
            // through a ref parameter of the remote data access.
            if (m_oAppObject.User.Manufacturer)
            {
                m_oFavorite.ClientName = m_oAppObject.RemoteDataAccessSQL.GetClientName(m_oAppObject.User.ClientDefaultID);
            }
            else
            {
                string sClientName = string.Empty;
                m_oAppObject.RemoteDataAccess.GetClientName(m_oAppObject.User.ClientDefaultID, ref sClientName);
                m_oFavorite.ClientName = sClientName;
            }
        }

        /// <summary>
        /// Keeps the caller's favorite by reference, so later changes made in this window apply to
        /// that object; btnEdit_Click passes a clone for this reason.
        /// </summary>
        public void InitializedEditFavorite(Favorite oFavorite)
        {
            oFavorite.UserAction = FavoriteActions.EditFavorite;
            m_UserAction = FavoriteActions.EditFavorite;
            m_oFavorite = oFavorite;
        }

        /// <summary>
        /// Save mode creates a new favorite from the passed one; btnCopy_Click passes a copy so the
        /// list entry itself is not altered.
        /// </summary>
        public void InitializedSaveFavorite(Favorite oFavorite)
        {
            oFavorite.UserAction = FavoriteActions.SaveFavorite;
            m_UserAction = FavoriteActions.SaveFavorite;
            m_oFavorite = oFavorite;
        }

        private void FavoritesWindows_Loaded(object sender, RoutedEventArgs e)
        {
            // Text goes first because UIUpdateOnUserAction then overrides the title and panel
            // visibility for the active mode.
            SetAllControlsText();
            UIUpdateOnUserAction();

        }

        private void ToolBar_Loaded(object sender, RoutedEventArgs e)
        {
            //The overflow button will also be added to the toolbar's visual tree, which we don't want. So the following code catches the toolbar and hides the overflow button in its visual tree
            //http://www.codeproject.com/Articles/130451/C-Hide-Arrow-in-WPF-Toolbar
            ToolBar toolBar = sender as ToolBar;
            // OverflowGrid is looked up by its template part name; if the template has no such
            // part, nothing is hidden.
            FrameworkElement overflowGrid = toolBar.Template.FindName("OverflowGrid", toolBar) as FrameworkElement;
            if (overflowGrid != null)
            {
                overflowGrid.Visibility = Visibility.Collapsed;
            }
        }

        /// <summary>
        /// Rebuilds the whole view for the current mode; it also runs after a nested window saves
        /// and after a delete, which is why the counts are re-read first. The counts have to be
        /// current before the save-mode list decision and the radio button choice at the end.
        /// </summary>
        private void UIUpdateOnUserAction()
        {
            GetFavoriteCountInformation();

            //we want to ensure that the label is always the one that is designated by the user
            lblClient.Content = string.Format(BraberenQuoteControlsResources.Strings.PrimaryClient, m_oAppObject.AppConfig.SystemNameClientSingular);

            if (m_UserAction == FavoriteActions.EditFavorite || m_UserAction == FavoriteActions.SaveFavorite || m_UserAction == FavoriteActions.AddFavorite || m_UserAction == FavoriteActions.CopyFavorite)
            {
                // Fills m_UserClients with the clients linked to the current user, used below to
                // decide whether the client can be changed.
                m_oAppObject.RemoteDataAccess.GetUsersToClients(ref m_UserClients, m_oAppObject.User.UserID);

                //Load the selected Favorite to Favorite display
                m_FavoriteProductView.Initialize(m_oFavorite);

                // The panel shows one view at a time, and a WPF element cannot be added to a
                // second parent, so the panel is cleared before each add.
                UserControlPanel.Children.Clear();
                UserControlPanel.Children.Add(m_FavoriteProductView);

                // Make toolbar invisible
                ToolBarOption.Visibility = Visibility.Collapsed;

                // The client box is read-only; the client changes only through
                // btnClientSearch_Click.
                txtClient.IsEnabled = false;
                txtClient.Text = m_oFavorite.ClientName;
                txtName.Text = m_oFavorite.Name;

                if (m_UserAction == FavoriteActions.SaveFavorite || m_UserAction == FavoriteActions.CopyFavorite)
                {
                    //these are both ways to create a new Favorite, however one option wants to preselect the line item the user wants to copy first.
                    this.Title = string.Format(BraberenQuoteControlsResources.Strings.SaveAsFavorite, m_oAppObject.AppConfig.MyFavoritesNameSingular);
                    ConfigurePanel.Visibility = Visibility.Collapsed;
                    // When the limit is already reached in save or copy mode, the list is shown at
                    // once so the user can pick a favorite to overwrite; m_UserAction stays
                    // SaveFavorite, and ValidateBeforeSaveFavorite treats the zero count as an
                    // overwrite.
                    if (m_iAvalilableFavorites <= 0)
                    {
                        LoadAllFavorites();
                    }
                }//End if
                else if (m_UserAction == FavoriteActions.EditFavorite)
                {
                    this.Title = string.Format(BraberenQuoteControlsResources.Strings.EditFavoriteTitle, m_oAppObject.AppConfig.MyFavoritesNameSingular);
                    RadioButtonPanel.Visibility = Visibility.Collapsed;
                }//End else if
                else if (m_UserAction == FavoriteActions.AddFavorite)
                {
                    this.Title = string.Format(BraberenQuoteControlsResources.Strings.AddNewFavoriteTitle, m_oAppObject.AppConfig.MyFavoritesNameSingular);
                    //Remove Save as and Overwrite Radio option Panel
                    RadioButtonPanel.Visibility = Visibility.Collapsed;
                }

                // The client search is disabled only when the user has at most one linked client
                // and it is the favorite's client. For example, one linked client equal to
                // ClientID disables it, while one linked client that differs leaves it enabled so
                // the favorite can be moved to it.
                if (m_UserClients.Count <= 1 && m_UserClients.Contains(m_oFavorite.ClientID))
                {
                    //if there is only one client to user connection, we will just use what is default.
                    btnClientSearch.IsEnabled = false;
                }
            }//End if
            else if (m_UserAction == FavoriteActions.MyFavorites)
            {
                // List mode loads the list first and then hides every editing panel; Hidden,
                // unlike Collapsed, keeps the save button's space in the layout.
                LoadAllFavorites();
                this.Title = m_oAppObject.AppConfig.MyFavoritesName;
                RadioButtonPanel.Visibility = Visibility.Collapsed;
                ConfigurePanel.Visibility = Visibility.Collapsed;
                btnSave.Visibility = Visibility.Hidden;
                FavoriteInfoPanel.Visibility = Visibility.Collapsed;

                //If Favorite count is Zero then disable Copy, Edit, Delete and Update Option
                if (m_iFavoriteCount <= 0)
                {
                    btnCopy.IsEnabled = false;
                    btnEdit.IsEnabled = false;
                    btnDelete.IsEnabled = false;
                    btnUpdate.IsEnabled = false;
                }
                else
                {
                    btnCopy.IsEnabled = true;
                    btnEdit.IsEnabled = true;
                    btnDelete.IsEnabled = true;
                    btnUpdate.IsEnabled = true;
                }
            }

            //radio buttons are always accessible no matter which action you were doing, but if we are at max favorites, we will just immediately proceed to overwrite
            //so we make the save as option inaccessible and disable it. The overwrite option is default, so we have nothing to do there.
            if (m_iAvalilableFavorites <= 0)
            {
                // Setting IsChecked from code does not raise Click, so radOverwrite_Click does not
                // run here and the mode is left unchanged. For example, a max of 10 with 10 saved
                // gives 0 available, so overwrite is checked and save as is disabled.
                radOverwrite.IsChecked = true;
                radSaveAs.IsEnabled = false;
            }
            else
            {
                radSaveAs.IsChecked = true;
            }
        }

        /// <summary>
        /// Needs the network because the nested window saves remotely; with no selection nothing
        /// happens. The child gets a Copy of the selection in save mode, and the list is rebuilt
        /// only if the child reports a completed save.
        /// </summary>
        private void btnCopy_Click(object sender, RoutedEventArgs e)
        {
            if (m_oAppObject.NetworkIsAvailable)
            {
                Favorite selectedFavorite = m_ListFavoriteProductView.GetSelectedFavorite();

                if (selectedFavorite != null)
                {
                    Favorite oSelectedFavorite = selectedFavorite.Copy();

                    using (FavoritesWindows oFavoriteWindow = new FavoritesWindows(m_oAppObject, m_oProgrammingPoints, m_ParentForm))
                    {
                        oFavoriteWindow.InitializedSaveFavorite(oSelectedFavorite);
                        UIHelper.SetWPFWindowWithWinFormsParentWindow(oFavoriteWindow, m_ParentForm);
                        oFavoriteWindow.ShowDialog();

                        if (oFavoriteWindow.SaveFavoriteCompleted)
                        {
                            UIUpdateOnUserAction();
                        }
                    }
                }
            }
            else
            {
                //There is not network connection to save changes to the Favorite.
                System.Windows.MessageBox.Show(BraberenQuoteControlsResources.Strings.NetworkConnectionUnavailable, this.Title, System.Windows.MessageBoxButton.OK, System.Windows.MessageBoxImage.Hand);
            }
        }

        /// <summary>
        /// Checks the remaining capacity before opening the child, so adding from the list never
        /// starts once the limit is reached; the child gets a new, empty favorite in add mode.
        /// </summary>
        private void btnAdd_Click(object sender, RoutedEventArgs e)
        {
            if (m_oAppObject.NetworkIsAvailable)
            {
                if (m_iAvalilableFavorites > 0)
                {
                    Favorite oFavorite = new Favorite();

                    using (FavoritesWindows oFavoriteWindow = new FavoritesWindows(m_oAppObject, m_oProgrammingPoints, m_ParentForm))
                    {
                        oFavoriteWindow.InitializedAddFavorite(oFavorite);
                        UIHelper.SetWPFWindowWithWinFormsParentWindow(oFavoriteWindow, m_ParentForm);
                        oFavoriteWindow.ShowDialog();

                        if (oFavoriteWindow.SaveFavoriteCompleted)
                        {
                            UIUpdateOnUserAction();
                        }
                    }
                }
                else
                {
                    System.Windows.MessageBox.Show(BraberenQuoteControlsResources.Strings.YouHaveReachedTheMaximumAllowedNumberOfItems, this.Title, System.Windows.MessageBoxButton.OK, System.Windows.MessageBoxImage.Warning);
                    return;
                }
            }
            else
            {
                //There is not network connection to save changes to the Favorite.
                System.Windows.MessageBox.Show(BraberenQuoteControlsResources.Strings.NetworkConnectionUnavailable, this.Title, System.Windows.MessageBoxButton.OK, System.Windows.MessageBoxImage.Hand);
            }
        }

        /// <summary>
        /// The child edits a Clone of the selected favorite, so cancelling in the child leaves the
        /// list's object as it was; the list is rebuilt only after a completed save.
        /// </summary>
        private void btnEdit_Click(object sender, RoutedEventArgs e)
        {
            if (m_oAppObject.NetworkIsAvailable)
            {
                Favorite selectedFavorite = m_ListFavoriteProductView.GetSelectedFavorite();

                if (selectedFavorite != null)
                {
                    Favorite oSelectedFavorite = new Favorite();
                    oSelectedFavorite = selectedFavorite.Clone();

                    using (FavoritesWindows oFavoriteWindow = new FavoritesWindows(m_oAppObject, m_oProgrammingPoints, m_ParentForm))
                    {
                        oFavoriteWindow.InitializedEditFavorite(oSelectedFavorite);
                        UIHelper.SetWPFWindowWithWinFormsParentWindow(oFavoriteWindow, m_ParentForm);
                        oFavoriteWindow.ShowDialog();

                        if (oFavoriteWindow.SaveFavoriteCompleted)
                        {
                            UIUpdateOnUserAction();
                        }
                    }
                }
            }
            else
            {
                //There is not network connection to save changes to the Favorite.
                System.Windows.MessageBox.Show(BraberenQuoteControlsResources.Strings.NetworkConnectionUnavailable, this.Title, System.Windows.MessageBoxButton.OK, System.Windows.MessageBoxImage.Hand);
            }
        }

        /// <summary>
        /// The list control deletes the selected favorites, then the view is rebuilt so the counts
        /// and button states match the new total.
        /// </summary>
        private void btnDelete_Click(object sender, RoutedEventArgs e)
        {
            if (m_oAppObject.NetworkIsAvailable)
            {
                m_ListFavoriteProductView.DeleteSelectedFavorites();
                UIUpdateOnUserAction();
            }
            else
            {
                //There is not network connection to save changes to the Favorite.
                System.Windows.MessageBox.Show(BraberenQuoteControlsResources.Strings.NetworkConnectionUnavailable, this.Title, System.Windows.MessageBoxButton.OK, System.Windows.MessageBoxImage.Hand);
            }
        }

        private void btnUpdate_Click(object sender, RoutedEventArgs e)
        {
            UpdatePK();
        }

        private void btnCancel_Click(object sender, RoutedEventArgs e)
        {
            this.Close();
        }

        /// <summary>
        /// Opens a nested edit window for a newly constructed favorite rather than the clicked row,
        /// and the list is not rebuilt after it closes.
        /// </summary>
        private void lvLineItems_MouseDoubleClick(object sender, MouseButtonEventArgs e)
        {
            Favorite oFavorite = new Favorite();

            using (FavoritesWindows oFavoriteWindow = new FavoritesWindows(m_oAppObject, m_oProgrammingPoints, m_ParentForm))
            {
                oFavoriteWindow.InitializedEditFavorite(oFavorite);
                UIHelper.SetWPFWindowWithWinFormsParentWindow(oFavoriteWindow, m_ParentForm);
                oFavoriteWindow.ShowDialog();
            }
        }

        /// <summary>
        /// Switches back to creating a new favorite: the single-favorite display replaces the list,
        /// and double click is enabled again on the list control.
        /// </summary>
        private void radSaveAs_Click(object sender, RoutedEventArgs e)
        {
            if (radSaveAs.IsChecked == true)
            {
                m_UserAction = FavoriteActions.SaveFavorite;
                m_oFavorite.UserAction = FavoriteActions.SaveFavorite;
                UserControlPanel.Children.Clear();
                UserControlPanel.Children.Add(m_FavoriteProductView);
                m_ListFavoriteProductView.DisableDoubleClick = false;
            }
        }

        /// <summary>
        /// Overwrite needs exactly one target, so the list is set to single selection, the mode
        /// becomes UpdateFavorite and the list replaces the display; double click is disabled while
        /// the target is being chosen.
        /// </summary>
        private void radOverwrite_Click(object sender, RoutedEventArgs e)
        {
            if (radOverwrite.IsChecked == true)
            {
                m_ListFavoriteProductView.lvLineItems.SelectionMode = SelectionMode.Single;
                m_UserAction = FavoriteActions.UpdateFavorite;
                m_oFavorite.UserAction = FavoriteActions.UpdateFavorite;
                LoadAllFavorites();
                m_ListFavoriteProductView.DisableDoubleClick = true;
            }
        }

        /// <summary>
        /// Manufacturer users and the local path each return a new collection, while the remote
        /// path fills the existing one in place, so the Clear matters only for the remote path. The
        /// result goes to the list control, which then replaces whatever the panel showed.
        /// </summary>
        private void LoadAllFavorites()
        {
            m_oFavoriteList.Clear();

            if (m_oAppObject.User.Manufacturer)
            {
                m_oFavoriteList = m_oAppObject.RemoteDataAccessSQL.GetAllUserFavorites(m_oAppObject.User.UserID, true, true);
            }
            else
            {
                if (!m_IsLocalDataUpTodate && m_oAppObject.NetworkIsAvailable)
                {
                    m_oAppObject.RemoteDataAccess.GetAllUserFavorites(m_oAppObject.User.UserID, m_oFavoriteList, true);
                }
                else
                {
                    m_oFavoriteList = m_oAppObject.LocalDataAccess.GetAllUserFavorites(m_oAppObject.User.UserID, true, true);
                }
            }

            m_ListFavoriteProductView.Initialize(m_oFavoriteList, m_oAppObject, m_oProgrammingPoints, m_ParentForm);

            UserControlPanel.Children.Clear();
            UserControlPanel.Children.Add(m_ListFavoriteProductView);
        }

        /// <summary>
        /// The count comes from the same source that LoadAllFavorites uses for this user. The
        /// available count can drop below zero if the stored count exceeds the configured max,
        /// which is why every check tests for zero or below.
        /// </summary>
        private void GetFavoriteCountInformation()
        {
            if (m_oAppObject.User.Manufacturer)
            {
                m_iFavoriteCount = m_oAppObject.RemoteDataAccessSQL.GetUserFavoriteCount(m_oAppObject.User.UserID);
            }
            else
            {
                if (m_oAppObject.NetworkIsAvailable && !m_IsLocalDataUpTodate)
                {
                    m_oAppObject.RemoteDataAccess.GetUserFavoriteCount(m_oAppObject.User.UserID, ref m_iFavoriteCount);
                }
                else
                {
                    m_iFavoriteCount = m_oAppObject.LocalDataAccess.GetUserFavoriteCount(m_oAppObject.User.UserID);
                }
            }

            m_iMaxFavorite = m_oAppObject.AppConfig.MaxMyFavorites;
            m_iAvalilableFavorites = m_iMaxFavorite - m_iFavoriteCount;
        }

        /// <summary>
        /// A client is required because the brands offered to the configurator are looked up for
        /// the favorite's client.
        /// </summary>
        private void btnConfigureUnit_Click(object sender, RoutedEventArgs e)
        {
            if (!string.IsNullOrEmpty(txtClient.Text))
            {
                m_IsUserModifyItem = ConfigureNewOrEditLIM();
            }
            else
            {
                System.Windows.MessageBox.Show(string.Format(BraberenQuoteControlsResources.Strings.PrimaryClientCannotBeBlank, m_oAppObject.AppConfig.SystemNameClientSingular),
                                                this.Title, System.Windows.MessageBoxButton.OK, System.Windows.MessageBoxImage.Hand);
            }
        }

        /// <summary>
        /// Returns true only when the configurator produced or edited a line item master; in that
        /// case the favorite takes the new master and its brand and the display is refreshed,
        /// otherwise the favorite is left as it was.
        /// </summary>
        private bool ConfigureNewOrEditLIM()
        {
            bool lineItemMasterPresent = false;

            //Get BrandIDs
            List<int> brandIDs = m_oAppObject.DataAccess.GetBrandsAllowed(m_oAppObject.AppConfig.BrandFilter, m_oAppObject.User.UserID, m_oFavorite.ClientID, true);

            // Only an empty brand list stops here; a null list continues to the configurator.
            if (brandIDs != null && brandIDs.Count <= 0)
            {
                System.Windows.MessageBox.Show(BraberenQuoteControlsResources.Strings.ThereAreCurrentlyNoBrandsAvailable, this.Title, System.Windows.MessageBoxButton.OK, System.Windows.MessageBoxImage.Hand);
                return lineItemMasterPresent;
            }

            // Both the new and the edit paths are pinned to the newest local window and door
            // configurator version.
            ConfiguratorStruct oConfiguratorStruct = m_oAppObject.LocalDataAccess.GetNewestVersion(m_oAppObject.LocalDataAccess.GetConfiguratorID(ConfiguratorTypes.WindowAndDoor));
            TormeVex.Quotation.clsLineItemMaster oLineItemMaster = new TormeVex.Quotation.clsLineItemMaster();

            //New Mode set default values
            if (m_UserAction == FavoriteActions.AddFavorite && m_oFavorite.LineItemMaster == null)
            {
                oLineItemMaster.ProductKnowledgeVer = oConfiguratorStruct.PKVersion;
                oLineItemMaster.ConfiguratorID = oConfiguratorStruct.ConfiguratorID;
                oLineItemMaster.ConfiguratorVersion = oConfiguratorStruct.Version;
                oLineItemMaster.CallConfiguratorOnQtyChange = false;
                oLineItemMaster.BrandID = -1;
            }
            else
            {
                // The existing master is edited through the same reference, so its version fields
                // are moved to the newest version even if the configurator is then cancelled.
                oLineItemMaster = m_oFavorite.LineItemMaster;

                //force to latest version
                oLineItemMaster.ProductKnowledgeVer = oConfiguratorStruct.PKVersion;
                oLineItemMaster.ConfiguratorID = oConfiguratorStruct.ConfiguratorID;
                oLineItemMaster.ConfiguratorVersion = oConfiguratorStruct.Version;
            }

            CallConfigurator callConfigurator = null;

            ConfiguratorStructList cfgStructList = m_oAppObject.LocalDataAccess.GetAllConfigurators(true, false, false);

            System.Collections.Hashtable htRulesDLLs = new System.Collections.Hashtable();
            foreach (ConfiguratorStruct cfg in cfgStructList)
            {
                // Hashtable.Add throws if two configurators share an ID, so the configurator list
                // must have unique IDs.
                htRulesDLLs.Add(cfg.ConfiguratorID, cfg);
            }

            // This quote exists only to pass the client and the allowed brands to the
            // configurator.
            clsQuotation oOwningQuote = new clsQuotation();

            oOwningQuote.ClientID = m_oFavorite.ClientID;
            oOwningQuote.BrandsAllowed = brandIDs;

            callConfigurator = new CallConfigurator(oConfiguratorStruct, m_oAppObject, m_oProgrammingPoints, oOwningQuote, htRulesDLLs);
            // Passing this window's handle makes the configurator's dialog owned by this window.
            callConfigurator.ParentWindowHandle = new System.Windows.Interop.WindowInteropHelper(this).Handle;
            callConfigurator.UseLatestPK = true;

            // Repeats the earlier condition so the new call goes with the defaults set for a new
            // master and the edit call goes with the existing one.
            if (m_UserAction == FavoriteActions.AddFavorite && m_oFavorite.LineItemMaster == null)
            {
                CallConfiguratorNewParams ccParams = new CallConfiguratorNewParams();
                ccParams.LineItemMaster = oLineItemMaster;

                lineItemMasterPresent = callConfigurator.NewLineItemMasterSingle(ccParams);

                if (lineItemMasterPresent)
                {
                    m_oFavorite.LineItemMaster = ccParams.LineItemMaster;
                }

            }
            else
            {
                CallConfiguratorEditParams ccParam = new CallConfiguratorEditParams();
                ccParam.LineItemMaster = oLineItemMaster;

                lineItemMasterPresent = callConfigurator.CallConfiguratorEditLineItemMaster(ccParam);

                if (lineItemMasterPresent)
                {
                    m_oFavorite.LineItemMaster = ccParam.LineItemMaster;
                }
            }

            if (lineItemMasterPresent)
            {
                // Putting the display back in the panel also replaces the list if overwrite mode
                // had shown it.
                m_oFavorite.BrandID = m_oFavorite.LineItemMaster.BrandID;
                m_oFavorite.UpdateFavorite();

                m_FavoriteProductView.Initialize(m_oFavorite);

                UserControlPanel.Children.Clear();
                UserControlPanel.Children.Add(m_FavoriteProductView);
            }

            return lineItemMasterPresent;

        }

        /// <summary>
        /// Opens the client picker; non-manufacturer users get it initialized with the remote data
        /// access. A chosen client is copied into the box and the favorite, and a null selection
        /// leaves both unchanged.
        /// </summary>
        private void btnClientSearch_Click(object sender, RoutedEventArgs e)
        {
            frmSelectClient frmSelClient = new frmSelectClient(m_oAppObject.AppConfig, m_oAppObject.AppConfig.ApplicationIconActual, m_oAppObject.RemoteDataAccessSQL, false, false, false);

            if (!m_oAppObject.User.Manufacturer)
            {
                frmSelClient.Initialized(m_oAppObject.User.Manufacturer, m_oAppObject.User.UserID, m_oAppObject.RemoteDataAccess);
            }

            frmSelClient.ShowDialog();

            if (frmSelClient.SelectedClientNameGuid != null)
            {
                txtClient.Text = frmSelClient.SelectedClientNameGuid.ClientName;
                m_oFavorite.ClientID = frmSelClient.SelectedClientNameGuid.ClientID;
                m_oFavorite.ClientName = frmSelClient.SelectedClientNameGuid.ClientName;
            }

            // A Windows Forms dialog shown with ShowDialog is not disposed when it closes, so it
            // is disposed here.
            frmSelClient.Dispose();

        }

        /// <summary>
        /// Closes only after a valid save; the Closing handler then skips its prompt because
        /// SaveFavorite has set m_IsFavoriteSaved.
        /// </summary>
        private void btnSave_Click(object sender, RoutedEventArgs e)
        {
            if (ValidateBeforeSaveFavorite())
            {
                this.Close();
            }
        }

        /// <summary>
        /// The saved flag is set before any write, so the close prompt is skipped even if a write
        /// does not succeed.
        /// </summary>
        private void SaveFavorite(Favorite favorite)
        {
            m_IsFavoriteSaved = true;

            favorite.LastUpdatedDate = DateTime.Now;

            if (m_oAppObject.User.Manufacturer)
            {
                // Manufacturer users save only through the SQL data access, with no local copy.
                m_oAppObject.RemoteDataAccessSQL.SaveFavorite(favorite);
            }
            else
            {
                m_oAppObject.RemoteDataAccess.SaveFavorite(favorite);

                if (favorite.FavoriteID != 0)
                {
                    //if the save failed, the FavoriteID would be 0; However, we cannot pull the ID from the DB because it auto increments
                    //However, if there is a connection available, we will update with that value if it was returned
                    //If there is no apparently connection available, then the ID will remain 0, which will need to be updated when the network reconnects
                    //and the id will be retrieved.
                    m_oAppObject.LocalDataAccess.SaveFavorite(favorite);
                }
            }
        }

        private bool IsFavoriteNameUnique()
        {
            bool isUnique = false;

            // Editing without changing the name, ignoring case, needs no lookup. For example,
            // renaming "Patio" to "patio" is accepted here; the comparison uses the current
            // culture's lowercase.
            if (m_UserAction == FavoriteActions.EditFavorite && m_oFavorite.Name.ToLower() == txtName.Text.ToLower())
            {
                isUnique = true;
            }

            // In overwrite mode, a name equal to the selected target's name is accepted because
            // that record is being replaced.
            if (m_UserAction == FavoriteActions.UpdateFavorite && m_ListFavoriteProductView.lvLineItems.SelectedItem != null && ((Favorite)m_ListFavoriteProductView.lvLineItems.SelectedItem).Name.ToLower() == txtName.Text.ToLower())
            {
                isUnique = true;
            }

            // Any other name is checked against the data source; non-manufacturer users get the
            // answer through a ref parameter.
            if (!isUnique)
            {
                if (m_oAppObject.User.Manufacturer)
                {
                    isUnique = m_oAppObject.RemoteDataAccessSQL.IsFavoriteNameUnique(m_oAppObject.User.UserID, txtName.Text);
                }
                else
                {
                    m_oAppObject.RemoteDataAccess.IsFavoriteNameUnique(m_oAppObject.User.UserID, txtName.Text, ref isUnique);
                }
            }

            return isUnique;
        }

        /// <summary>
        /// Moves the selected favorites' line item masters to the newest product knowledge by
        /// loading them into a temporary quote, running the update on it and saving each updated
        /// master back into its favorite.
        /// </summary>
        private void UpdatePK()
        {
            if (m_oAppObject.NetworkIsAvailable)
            {
                bool repriceAll = false;
                bool useTrialPricing = false;

                // Collects the selected favorites and reports through the ref flag whether trial
                // pricing applies to them.
                Favorites selectedLiM_Favorite = m_ListFavoriteProductView.GetSelectedFavoriteList(true, ref useTrialPricing);

                if (!useTrialPricing && selectedLiM_Favorite.Count > 0)
                {
                    ConfiguratorStruct latestLocalCfgVersion = m_oAppObject.LocalDataAccess.GetNewestVersion(m_oAppObject.LocalDataAccess.GetConfiguratorID(ConfiguratorTypes.WindowAndDoor));

                    // The temporary quote uses the client of the first selected favorite.
                    clsQuotation dummyQuote = CommonFunctions.GetQuote(m_oAppObject, selectedLiM_Favorite[0].ClientID, null, null, false);

                    foreach (Favorite o in selectedLiM_Favorite)
                    {
                        //***** These assignments are necessary just for the call to UpdatePK
                        o.LineItemMaster.Number = o.FavoriteID;
                        o.LineItemMaster.LineItemMasterID = System.Guid.NewGuid();
                        o.LineItemMaster.ConfiguratorID = latestLocalCfgVersion.ConfiguratorID;
                        o.LineItemMaster.ConfiguratorVersion = latestLocalCfgVersion.Version;
                        o.LineItemMaster.MyFavoriteName = o.Name;
                        dummyQuote.LineItemMasters.Add(o.LineItemMaster);
                        //***** Don't do anything with the Favorites list yet.... wait until after the UpdatePK
                    }


                    // Favorites are saved only when the update returns OK; on any other result
                    // nothing is saved, though the masters already carry the values set above.
                    if (UpdatePKStatic.RunUpdatePK(dummyQuote, null, m_oAppObject, m_oProgrammingPoints, false, false, false, true, false, false, true, false, false,
                                                System.Globalization.CultureInfo.InvariantCulture.LCID, UpdateLocations.Local, LineItemsOutOfDateReason.ProductKnowledge, null, false, ref repriceAll, false, false, false,
                                                System.Globalization.CultureInfo.CurrentCulture.LCID, m_ParentForm) == System.Windows.Forms.DialogResult.OK)
                    {
                        // Each returned master is matched to its favorite by Number and
                        // FavoriteID, and the inner loop stops at the first match; each matched
                        // favorite is saved in edit mode with the updated master.
                        foreach (TormeVex.Quotation.clsLineItemMaster libDummy in dummyQuote.LineItemMasters)
                        {
                            foreach (Favorite o in selectedLiM_Favorite)
                            {
                                if (o.FavoriteID == libDummy.Number)
                                {
                                    o.UserAction = FavoriteActions.EditFavorite;
                                    o.LineItemMaster = libDummy;
                                    o.UpdateFavorite();
                                    SaveFavorite(o);
                                    break;
                                }
                            }
                        }
                    }
                }
                else
                {
                    // Shown whenever trial pricing is reported or nothing is selected, and nothing
                    // is updated.
                    System.Windows.MessageBox.Show(string.Format(BraberenQuoteControlsResources.Strings.YouHaveSelectedMultipleClientsPleaseSelectItemsWithTheSameClient, m_oAppObject.AppConfig.SystemNameClientPlural, m_oAppObject.AppConfig.SystemNameClientSingular),
                                                    this.Title, System.Windows.MessageBoxButton.OK, System.Windows.MessageBoxImage.Hand);
                    return;

                }
            }
            else
            {
                System.Windows.MessageBox.Show(BraberenQuoteControlsResources.Strings.NetworkConnectionUnavailable, this.Title, System.Windows.MessageBoxButton.OK, System.Windows.MessageBoxImage.Hand);
            }
        }

        private void WPFWrapper_Closing(object sender, System.ComponentModel.CancelEventArgs e)
        {
            //if the user has entered anything on this screen, then do the save check. Otherwise, just close
            if (!CloseFormValidation())
            {
                e.Cancel = true;
            }
        }

        /// <summary>
        /// Returns false to keep the window open. The prompt appears only when nothing has been
        /// saved and the unit was configured or the name or client text differs, compared
        /// case-sensitively.
        /// </summary>
        private bool CloseFormValidation()
        {
            bool closeForm = true;

            if (!m_IsFavoriteSaved)
            {
                if (m_IsUserModifyItem || m_oFavorite.Name != txtName.Text || m_oFavorite.ClientName != txtClient.Text)
                {
                    FENMEROMessageBox oFENMEROMessageBox = new FENMEROMessageBox();
                    oFENMEROMessageBox.Caption = this.Title;
                    oFENMEROMessageBox.Text = BraberenQuoteControlsResources.Strings.ThereAreUnsavedChangesOnThisFormDoYouWantToSaveBeforeProceeding;
                    oFENMEROMessageBox.Icon = StandardMessageBoxIcons.Question;
                    FENMEROMessageBoxButton oSaveBtn = new FENMEROMessageBoxButton();
                    oSaveBtn.Text = BraberenQuoteControlsResources.Strings.Save;
                    oSaveBtn.Value = "Save";
                    oFENMEROMessageBox.AddButton(oSaveBtn);
                    FENMEROMessageBoxButton oDontSaveBtn = new FENMEROMessageBoxButton();
                    oDontSaveBtn.Text = BraberenQuoteControlsResources.Strings.DontSaveButtonLabel;
                    oDontSaveBtn.Value = "DontSave";
                    oFENMEROMessageBox.AddButton(oDontSaveBtn);
                    FENMEROMessageBoxButton oCancelBtn = new FENMEROMessageBoxButton();
                    oCancelBtn.Text = BraberenQuoteControlsResources.Strings.Cancel;
                    oCancelBtn.Value = "Cancel";
                    oFENMEROMessageBox.AddButton(oCancelBtn);
                    string sResult = oFENMEROMessageBox.Show();

                    // Save closes only if validation and the save succeed; Cancel keeps the window
                    // open; Don't Save or any other result closes without saving.
                    if (sResult == oSaveBtn.Value)
                    {
                        closeForm = ValidateBeforeSaveFavorite();
                    }
                    else if (sResult == oCancelBtn.Value)
                    {
                        closeForm = false;
                    }
                }
            }

            return closeForm;
        }

        /// <summary>
        /// Checks run in a fixed order, network, name, client, configured unit, unique name, then
        /// length of at most 50, and the first failure shows its message and returns false.
        /// </summary>
        private bool ValidateBeforeSaveFavorite()
        {
            bool isValid = false;

            if (m_oAppObject.NetworkIsAvailable)
            {
                if (!string.IsNullOrEmpty(txtName.Text))
                {
                    if (!string.IsNullOrEmpty(txtClient.Text))
                    {
                        if (m_oFavorite.LineItemMaster != null)
                        {
                            if (this.IsFavoriteNameUnique())
                            {
                                if (txtName.Text.Length <= 50)
                                {
                                    bool isValidToProceed = true;
                                    m_oFavorite.Name = txtName.Text;

                                    // if we are doing an action of update (so they chose overwrite) or if we are at max favorites (and will be automatically overwriting)
                                    // then the name in the overwrite part needs to be correct
                                    if (m_UserAction == FavoriteActions.UpdateFavorite || m_iAvalilableFavorites <= 0)
                                    {
                                        // Edit mode never asks to overwrite, even at the limit,
                                        // because it replaces its own record. For example, with a
                                        // limit of 10, 10 saved and an edit, the save goes through
                                        // directly.
                                        if (m_UserAction != FavoriteActions.EditFavorite)
                                        {
                                            isValidToProceed = false;
                                            // Any answer other than No goes ahead; on No nothing
                                            // is saved, false is returned and the window stays
                                            // open.
                                            if (System.Windows.MessageBox.Show(string.Format(BraberenQuoteControlsResources.Strings.AreYouSureYouWantToOverwriteTheSelectedFavorite, m_oAppObject.AppConfig.MyFavoritesNameSingular), BraberenQuoteControlsResources.Strings.Confirmation,
                                                                                System.Windows.MessageBoxButton.YesNo) != System.Windows.MessageBoxResult.No)
                                            {
                                                //this code shouldn't be necessary, but adding just in case we are somehow not adding this (seems like the favorite ID is always set, but we want to be extra sure)
                                                Favorite selectedFavorite = m_ListFavoriteProductView.GetSelectedFavorite();
                                                if (selectedFavorite != null)
                                                {
                                                    m_oFavorite.FavoriteID = selectedFavorite.FavoriteID;
                                                }
                                                //need to set update mode to update in case they chose to add a new favorite but chose the option to overwrite or ended up with max reached. In both cases, they TRIED to add when
                                                //a max favorite was reached, and we are asking if they actually want to overwrite.
                                                m_oFavorite.UserAction = FavoriteActions.UpdateFavorite;
                                                isValidToProceed = true;

                                            }
                                        }
                                    }

                                    if (isValidToProceed)
                                    {
                                        SaveFavorite(m_oFavorite);
                                        // Sets both the result and the flag the parent window
                                        // checks after ShowDialog.
                                        isValid = SaveFavoriteCompleted = true;
                                    }
                                }
                                else
                                {
                                    System.Windows.MessageBox.Show(BraberenQuoteControlsResources.Strings.TheNameIsTooLong, this.Title, System.Windows.MessageBoxButton.OK, System.Windows.MessageBoxImage.Hand);
                                }
                            }
                            else
                            {
                                System.Windows.MessageBox.Show(BraberenQuoteControlsResources.Strings.DuplicateFavoriteName, this.Title, System.Windows.MessageBoxButton.OK, System.Windows.MessageBoxImage.Hand);
                            }
                        }
                        else
                        {
                            System.Windows.MessageBox.Show(BraberenQuoteControlsResources.Strings.PleaseConfigureAUnit, this.Title, System.Windows.MessageBoxButton.OK, System.Windows.MessageBoxImage.Hand);
                        }
                    }
                    else
                    {
                        System.Windows.MessageBox.Show(string.Format(BraberenQuoteControlsResources.Strings.PrimaryClientCannotBeBlank, m_oAppObject.AppConfig.SystemNameClientSingular), this.Title, System.Windows.MessageBoxButton.OK, System.Windows.MessageBoxImage.Hand);
                    }
                }
                else
                {
                    System.Windows.MessageBox.Show(BraberenQuoteControlsResources.Strings.NameCannotBeBlank, this.Title, System.Windows.MessageBoxButton.OK, System.Windows.MessageBoxImage.Hand);
                }
            }
            else
            {
                System.Windows.MessageBox.Show(BraberenQuoteControlsResources.Strings.NetworkConnectionUnavailable, this.Title, System.Windows.MessageBoxButton.OK, System.Windows.MessageBoxImage.Hand);
            }

            return isValid;
        }

    }
}
