// Stand-in for 106's bid sheet dialog: BidSheetDialog.xaml and the wizard view model its code-behind
// (106_ValmeVo/src/BidSheetDialog.xaml.cs, out of the build) hosts are in no part. It is the window
// BidSheetGenerator shows for the chosen client, with the configured icon; the wizard's steps are
// not in it. WPF does not run under Mono.
using System;
using System.Windows;
using System.Windows.Media.Imaging;
using ZALDETIA.ApplicationObject;

namespace ValmeVo
{
    public class BidSheetDialog : Window
    {
        public BidSheetDialog(clsApplicationObject appObject, Guid clientID)
        {
            Title = "Bid Sheet";
            ClientID = clientID;
            if (!String.IsNullOrEmpty(appObject.AppConfig.ApplicationIcon) && System.IO.File.Exists(appObject.AppConfig.ApplicationIcon))
            {
                Icon = BitmapFrame.Create(new Uri(appObject.AppConfig.ApplicationIcon));
            }
        }

        /// <summary>The client the bid sheet is for.</summary>
        public Guid ClientID { get; private set; }
    }
}
