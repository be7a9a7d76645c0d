using ZALDETIA.ApplicationObject;
using ZALDETIA.BraberenUI;
using ZALDETIA.LocalDataAccess;
using WeltaRia.ProgrammingPoints;
using System;

namespace ValmeVo
{
    public static class BidSheetGenerator
    {
        /// <summary>
        /// The entry point programmatically called when generating a new bid sheet
        /// </summary>
        /// <param name="appObject"></param>
        /// <param name="programmingPoints"></param>
        public static void CreateBidSheet(clsApplicationObject appObject, AProgrammingPoints programmingPoints)
        {
            // First, need to figure out what client the user is creating the bid for
            var clientID = GetClient(appObject, programmingPoints);

            // An empty ID means the search was cancelled, so no bid sheet is shown.
            if (clientID != Guid.Empty)
            {
                ShowBidSheet(appObject, clientID);
            }
        }

        public static Guid GetClient(clsApplicationObject appObject, AProgrammingPoints programmingPoints)
        {
            Guid bidClientID = Guid.Empty;

            var lda = appObject.LocalDataAccess;
            // Manufacturers always go through the search, even with a single client. Other users
            // search only when they have more than one client.
            if (appObject.User.Manufacturer || lda.GetClientsForUserCount(appObject.User.UserID, appObject.User.Manufacturer) > 1)
            {
                // if manufacturer or user has multiple clients, need to search for the client. 
                string sQuickSearchHeader = "Select Client";
                // As in BidSheetDialog, a missing icon file is allowed and no icon is passed.
                string iconPath = appObject.AppConfig.ApplicationIcon;
                var clientSearchIcon = (!string.IsNullOrEmpty(iconPath) && System.IO.File.Exists(iconPath)) ? new System.Drawing.Icon(iconPath) : null;
                var formClientSearch = new FormClientSearch(clientSearchIcon,
                                                            sQuickSearchHeader, appObject, programmingPoints);
                
                if (formClientSearch.ShowDialog() == System.Windows.Forms.DialogResult.OK)
                {
                    // Only the first selected client is used when the search returns several.
                    bidClientID = formClientSearch.ClientIDs[0];
                }
            }
            else
            {
                // With one client or none, the single client is taken directly. The cast assumes
                // GetClientForUser returns a Guid for this user.
                bidClientID = (Guid)lda.GetClientForUser(appObject.User.UserID);
            }

            return bidClientID;
        }

        public static void ShowBidSheet(clsApplicationObject appObject, Guid clientID)
        {
            // Center the bid sheet window
            var bidSheetWindow = new BidSheetDialog(appObject, clientID) { WindowStartupLocation = System.Windows.WindowStartupLocation.CenterScreen };
            
            // the dialog result is ignored
            bidSheetWindow.ShowDialog();
        }
    }
}
