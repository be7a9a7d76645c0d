using System.Windows.Controls;
using TormeVex;

namespace WeltaRia
{
    /// <summary>Shows one favorite in the favorites window (FavoritesWindows hands it the favorite to show): its name, client, description and last update.</summary>
    public class FavoriteDisplayControl : UserControl
    {
        private readonly TextBlock text = new TextBlock { Margin = new System.Windows.Thickness(5), TextWrapping = System.Windows.TextWrapping.Wrap };

        public FavoriteDisplayControl()
        {
            Content = text;
        }

        public void Initialize(Favorite favorite)
        {
            text.Text = string.Join(System.Environment.NewLine, favorite.Name, favorite.ClientName, favorite.Description,
                favorite.LastUpdatedDate == default(System.DateTime) ? string.Empty : favorite.LastUpdatedDate.ToString());
        }
    }
}
