using System;
using System.Linq;
using System.Windows.Controls;
using TormeVex;
using WeltaRia.ProgrammingPoints;
using ZALDETIA.ApplicationObject;

namespace WeltaRia
{
    /// <summary>
    /// The favorites list of the favorites window (FavoritesWindows): the user's favorites, the selection it reports (MyFavoriteSelected),
    /// and the deletion of the selected ones through the user's data access. A double click edits the favorite, unless disabled.
    /// </summary>
    public class FavoriteListDisplayControl : UserControl
    {
        public ListView lvLineItems = new ListView { SelectionMode = SelectionMode.Extended };
        public event FavoritesWindows.MyFavoritesUserControlEventHandlerWPF MyFavoriteSelected;
        public bool DisableDoubleClick { get; set; }

        private Favorites favorites = new Favorites();
        private clsApplicationObject appObject;
        private AProgrammingPoints programmingPoints;
        private System.Windows.Forms.Form parentForm;

        public FavoriteListDisplayControl()
        {
            var view = new GridView();
            foreach (string column in new[] { "Name", "ClientName", "Description", "LastUpdatedDate" })
                view.Columns.Add(new GridViewColumn { Header = column, DisplayMemberBinding = new System.Windows.Data.Binding(column) });
            lvLineItems.View = view;
            lvLineItems.SelectionChanged += (s, e) => MyFavoriteSelected?.Invoke(this, e);
            lvLineItems.MouseDoubleClick += LvLineItems_MouseDoubleClick;
            Content = lvLineItems;
        }

        public void Initialize(Favorites favoriteList, clsApplicationObject appObject, AProgrammingPoints programmingPoints, System.Windows.Forms.Form parentForm)
        {
            favorites = favoriteList;
            this.appObject = appObject;
            this.programmingPoints = programmingPoints;
            this.parentForm = parentForm;
            lvLineItems.ItemsSource = null;
            lvLineItems.ItemsSource = favorites;
        }

        public Favorite GetSelectedFavorite()
        {
            return lvLineItems.SelectedItem as Favorite;
        }

        /// <summary>The selected favorites; with <paramref name="checkSameClient"/>, the flag is set when they are not all of one client.</summary>
        public Favorites GetSelectedFavoriteList(bool checkSameClient, ref bool clientsDiffer)
        {
            var selected = new Favorites();
            selected.AddRange(lvLineItems.SelectedItems.Cast<Favorite>());
            if (checkSameClient)
                clientsDiffer = selected.Select(f => f.ClientID).Distinct().Count() > 1;
            return selected;
        }

        /// <summary>Deletes the selected favorites where the user's favorites are kept (the server's database for a manufacturer, else the remote and local data).</summary>
        public void DeleteSelectedFavorites()
        {
            foreach (Favorite favorite in lvLineItems.SelectedItems.Cast<Favorite>().ToList())
            {
                if (appObject.User.Manufacturer)
                    appObject.RemoteDataAccessSQL.DeleteFavorite(favorite.FavoriteID, appObject.User.UserID);
                else
                {
                    appObject.RemoteDataAccess.DeleteFavorite(favorite.FavoriteID, appObject.User.UserID);
                    appObject.LocalDataAccess.DeleteFavorite(favorite.FavoriteID, appObject.User.UserID);
                }
                favorites.Remove(favorite);
            }
            Initialize(favorites, appObject, programmingPoints, parentForm);
        }

        private void LvLineItems_MouseDoubleClick(object sender, System.Windows.Input.MouseButtonEventArgs e)
        {
            Favorite selected = GetSelectedFavorite();
            if (DisableDoubleClick || selected == null)
                return;
            Favorite edited = selected.Clone();
            using (var window = new FavoritesWindows(appObject, programmingPoints, parentForm))
            {
                window.InitializedEditFavorite(edited);
                UIHelper.SetWPFWindowWithWinFormsParentWindow(window, parentForm);
                window.ShowDialog();
                // A saved edit shows in the list, as FavoritesWindows' Edit button lists the favorites again.
                if (window.SaveFavoriteCompleted)
                {
                    favorites[favorites.IndexOf(selected)] = edited;
                    Initialize(favorites, appObject, programmingPoints, parentForm);
                }
            }
        }
    }
}
