using System;
using System.Drawing;
using System.Windows;
using System.Windows.Forms;
using System.IO;
using WeltaRia.UI;
using TormeVex;

namespace WeltaRia.UI
{
    /// <summary>
    /// This form enables viewing info links which are either documents or web pages inside a browser control.
    /// </summary>
    public partial class InfoLinkViewerForm : System.Windows.Forms.Form
    {
        private HelpProvider hpHelpProvider;
        private const string HELP_FILE_NAME = "BrabeRen.chm";
        // The following help file topic is a subfolder of the HHC help project named Configurator Help.
        private const string HELP_FILE_TOPIC = "BrabeRen/Intro_to_BrabeRen/Introduction_to_BrabeRen.htm";
        private IWin32Window m_oParent;

        /// <summary>
        /// Creates the infolink viewer form with specified info link to view the document or web page.
        /// </summary>
        /// <param name="InfoLinkURL">Info link URL that contains the path to the document or web page.</param>
        public InfoLinkViewerForm(string InfoLinkURL)
        {
            InitializeComponent();

            hpHelpProvider = new HelpProvider();
            this.HelpButton = true;
            hpHelpProvider.HelpNamespace = HELP_FILE_NAME;
            //  Set a Help keyword for the form.
            hpHelpProvider.SetHelpKeyword(this, HELP_FILE_TOPIC);
            //  Initialize a help navigator for the form.
            hpHelpProvider.SetHelpNavigator(this, HelpNavigator.Topic);
            //  Enable HelpProvider on Form.
            hpHelpProvider.SetShowHelp(this, true);

            // Directly display image formats like jpeg, bitmap etc.
            if (InfoLinkURL.EndsWith(".png") || InfoLinkURL.EndsWith(".jpg") || InfoLinkURL.EndsWith(".jpeg") || InfoLinkURL.EndsWith(".gif") || InfoLinkURL.EndsWith(".bmp"))
            {
                // Image links are wrapped in an img tag rather than navigated to. EndsWith is
                // case-sensitive here, so ".PNG" takes the Navigate branch.
                this.webBrowser1.DocumentText = "<html><body><img src=\"" + InfoLinkURL + "\"></body></html>";
            }
            else
            {
                this.webBrowser1.Navigate(InfoLinkURL);
            }
        }

        public static void LaunchInfoLinkViewerForm(string InfoLinkURL, ParadigmPlusAppConfig ConfiguratorAppConfig, IWin32Window ParentForm, Icon FormIcon, string ConfiguratorImagesPath, Window parentWindow)
        {
            // A relative InfoLink URL is resolved against the images folder when such a file exists.
            try
            {
                string ResultInfolink = InfoLinkURL;
                // Path.Combine returns its second argument unchanged when that argument is rooted,
                // so leading slashes are stripped first. For example, "\docs\a.pdf" becomes
                // "docs\a.pdf", which combines to "<images folder>\docs\a.pdf".
                while (!String.IsNullOrEmpty(ResultInfolink) && (ResultInfolink.StartsWith("/") || ResultInfolink.StartsWith("\\")))
                {
                    ResultInfolink = ResultInfolink.Substring(1, ResultInfolink.Length - 1);
                }
                ResultInfolink = Path.Combine(ConfiguratorImagesPath, ResultInfolink);
                // The resolved path replaces the link only when that file exists. Otherwise the
                // original URL is passed on unchanged.
                if (File.Exists(ResultInfolink))
                    InfoLinkURL = ResultInfolink;
            }
            catch
            {
            }
            // Any exception from resolving the path, such as a null images path, is swallowed
            // above, and the link is then opened as given.
            InfoLinkViewerForm frmLinkForm = new InfoLinkViewerForm(InfoLinkURL);
            if (ConfiguratorAppConfig != null)
            {
                frmLinkForm.Width = ConfiguratorAppConfig.InfoLinkPopUpWidth;
                frmLinkForm.Height = ConfiguratorAppConfig.InfoLinkPopUpHeight;
                Screen screen = System.Windows.Forms.Screen.FromPoint(frmLinkForm.Location);
                Rectangle workingArea = screen.Bounds;
                // Centres the popup on the screen. For example, a 1920 wide screen and an 800 wide
                // form give x = 560.
                int x = workingArea.Left + (workingArea.Width - frmLinkForm.Width) / 2;
                int y = workingArea.Top + (workingArea.Height - frmLinkForm.Height) / 2;
                // A form larger than the screen would get a negative offset. For example, a height
                // of 1200 on a 1080 screen gives y = -60, which is clamped to 0.
                if (x < 0 || y < 0)
                {
                    if (x < 0)
                    {
                        x = 0;
                    }

                    if (y < 0)
                    {
                        y = 0;
                    }
                }
                // Without Manual, Show would ignore the Location set below.
                frmLinkForm.StartPosition = FormStartPosition.Manual;
                frmLinkForm.Location = new System.Drawing.Point(x, y);
            }
            frmLinkForm.Icon = FormIcon;
            // Kept so the closing handler can bring the owner forward again.
            frmLinkForm.m_oParent = ParentForm;
            frmLinkForm.FormClosing += new FormClosingEventHandler(frmInfoLinkForm_FormClosing);
            if (parentWindow != null)
            {
                // A WPF Window is not an IWin32Window, so its HWND is wrapped to make it the owner
                // of this form.
                NativeWindow nativeWindow = new NativeWindow();
                nativeWindow.AssignHandle(new System.Windows.Interop.WindowInteropHelper(parentWindow).Handle);
                frmLinkForm.FormClosed += (s, args) => nativeWindow.ReleaseHandle();
                frmLinkForm.Show(nativeWindow);
            }
            else if (ParentForm != null)
            {
                frmLinkForm.Show(ParentForm);
            }
            else
            {
                frmLinkForm.Show();
            }
        }

        private static void frmInfoLinkForm_FormClosing(object sender, FormClosingEventArgs e)
        {
            InfoLinkViewerForm frmLinkForm = sender as InfoLinkViewerForm;
            if (frmLinkForm != null)
            {
                // Detached so the handler runs only once for each form.
                frmLinkForm.FormClosing -= new FormClosingEventHandler(frmInfoLinkForm_FormClosing);
                if (frmLinkForm.m_oParent != null && frmLinkForm.m_oParent is WinFormsWindowHandleWrapper)
                {
                    Window rootWindow = System.Windows.Interop.HwndSource.FromHwnd(frmLinkForm.m_oParent.Handle).RootVisual as Window;
                    if (rootWindow != null)
                    {
                        // Toggling Topmost around Activate forces the owner to the front.
                        rootWindow.Topmost = true;
                        rootWindow.Activate();
                        rootWindow.Topmost = false;
                    }
                }
            }
        }

        /// <summary>
        /// Prints the document within the web-browser control.
        /// </summary>
        /// <param name="sender"></param>
        /// <param name="e"></param>
        private void tsbPrint_Click(object sender, EventArgs e)
        {
            if (this.webBrowser1 != null)
            {
                this.webBrowser1.ShowPrintDialog();
            }
        }
    }
}
