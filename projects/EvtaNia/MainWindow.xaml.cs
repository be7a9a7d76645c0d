/*
 * Runs a WPF dialog that files a help request for the quote named on the command line, as a task
 * in a SharePoint list reached through Microsoft Graph. The constructor reads the quote number and
 * user name from the arguments, then decrypts a local config file and a per-user temp XML file
 * into fields and the static Shared store. LoadSettings must run before LoadMilenixTempData
 * because it may rename the temp file that LoadMilenixTempData opens. When the window loads, Init
 * resolves the site and tasks list, then loads the user, client, categories, quote and teams in a
 * fixed order, after which InitializeGUI turns the categories into radio buttons and fades out the
 * loading overlay. Submitting validates the form, gets a tracking number from a web service and
 * posts a task whose team comes from GetTeam, then shuts the app down on success. The toggle
 * button loads the quote's existing tasks and widens the window to show them.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Net.Http;
using System.Windows;
using System.Windows.Controls;
using System.Xml.Linq;
using System.Windows.Media.Animation;
using Microsoft.Graph;
using System.Data;
using System.Threading.Tasks;
using TormeVex;
using System.IO;
using System.Xml;
using System.ComponentModel;
using System.Runtime.CompilerServices;

namespace EvtaNia
{
    /// <summary>
    /// Interaction logic for MainWindow.xaml
    /// </summary>
    public partial class QuoteHelpDialog : Window
    {                
        /// <summary>
        /// Created in the constructor from the two constants below and used for every site, list
        /// and item call, so nothing that talks to Graph can run before the constructor has set it.
        /// </summary>
        private GraphAPI _GraphAPI;
        private const string GraphClientID = "YOUR_GRAPH_CLIENT_ID";
        private const string GraphClientSecret = "YOUR_GRAPH_CLIENT_SECRET";
        /// <summary>
        /// A relative path, so it resolves against the process working directory; when the file is
        /// absent LoadSettings reads nothing and the defaults below stay in force.
        /// </summary>
        private const string sConfigENC = "MilenixSettings.config.enc";

        /// <summary>
        /// Sent as the Env query value when asking for a tracking number and compared with TEST in
        /// GetCurrentQuote; it is set only from the config file.
        /// </summary>
        private string SystemName;
        /// <summary>
        /// Host and site path of the CRM site, filled by LoadSettings from the Site entry keyed CRM
        /// and passed to GetSite in Init.
        /// </summary>
        private string CRMHostName = "";
        private string CRMRelativeUrl = "";
        /// <summary>
        /// Default temp file name. LoadSettings may replace it, and UserTempFilePath reads it, so
        /// the config must be loaded before the temp data.
        /// </summary>
        private string sMilenixTempData = "MilenixDataTemp.xml.enc";
        /// <summary>
        /// Name of the tasks list content type that CreateTask looks up by exact match; the
        /// config's CRMQuoteHelpContentType setting overrides it.
        /// </summary>
        private string sContentType = "Quote Help";
        /// <summary>
        /// Shown after a task is added, just before shutdown; the config's SuccessMessage setting
        /// overrides it.
        /// </summary>
        private string _SuccessMessage = "Your Quote Help request was successfully submitted. A Customer Support Representative will contact you when they have the requested information.";        
        /// <summary>
        /// Returns null when the temp file does not exist. LoadMilenixTempData then skips loading,
        /// which leaves Shared empty.
        /// </summary>
        private string UserTempFilePath
        {
            get
            {
                // With the default name this checks the current user's temp folder for
                // MilenixDataTemp.xml.enc.
                string sUserFilePath = Path.Combine(Path.GetTempPath(), sMilenixTempData);
                if (System.IO.File.Exists(sUserFilePath))
                {
                    return sUserFilePath;
                }
                else
                {
                    return null;
                }
            }
        }

        /// <summary>
        /// Holds whichever storyboard started last; LoadingFinished, ExpandWindow and ShrinkWindow
        /// each replace it with a new one.
        /// </summary>
        private Storyboard stForm;

        /// <summary>
        /// True from the start of ExpandWindow until ShrinkWindow runs; btnToggleTasks_Click uses
        /// it to choose which way to animate.
        /// </summary>
        private bool bWindowExpanded;
        /// <summary>
        /// The window width at construction: the target when shrinking and the base that
        /// ExpandWindow adds 510 to.
        /// </summary>
        private double dWindowWidthMinimum;
        /// <summary>
        /// Third command-line argument; it becomes the user name only when the temp data supplies
        /// none.
        /// </summary>
        private string sProQuoteUserName = "";

        /// <summary>
        /// Overlay that hides the form while loading. It spans both grid columns and is painted
        /// with the window background.
        /// </summary>
        private System.Windows.Shapes.Rectangle recLoading = new System.Windows.Shapes.Rectangle();
        private System.Windows.Controls.Label lblLoading = new System.Windows.Controls.Label();        

        private System.Data.DataTable dtUsers = new System.Data.DataTable();

        /// <summary>
        /// Filled by GetCRMTypes with up to 10 category items carrying ID and Title; InitializeGUI
        /// makes one radio button per item.
        /// </summary>
        private List<ListItem> Categories = new List<ListItem>();
        /// <summary>
        /// Filled by GetCRMTeams with up to 100 teams; GetTeam picks one of them by title.
        /// </summary>
        private List<ListItem> Teams = new List<ListItem>();

        public QuoteHelpDialog()
        {
            InitializeComponent();
            try
            {
                // Built first so that Init can use it once the window has loaded.
                _GraphAPI = new GraphAPI(GraphClientID, GraphClientSecret);

                recLoading.Fill = Background;
                // Spanning two columns lets the overlay cover both the form and the tasks column.
                recLoading.SetValue(Grid.ColumnSpanProperty, 2);

                lblLoading.Content = "Loading...";
                lblLoading.FontFamily = new System.Windows.Media.FontFamily("Arial");
                lblLoading.FontSize = 14;
                lblLoading.VerticalAlignment = VerticalAlignment.Center;
                lblLoading.HorizontalAlignment = HorizontalAlignment.Center;
                // Binds the label's opacity to the rectangle's, so the single fade in
                // LoadingFinished hides both.
                System.Windows.Data.Binding OpacityBind = new System.Windows.Data.Binding
                {
                    Mode = System.Windows.Data.BindingMode.OneWay,
                    Source = recLoading,
                    Path = new PropertyPath(FrameworkElement.OpacityProperty)
                };
                lblLoading.SetBinding(FrameworkElement.OpacityProperty, OpacityBind);


                // Added after the XAML children, so they draw on top of them in the same cells.
                MainWindowGrid.Children.Add(recLoading);
                MainWindowGrid.Children.Add(lblLoading);
                // Stays disabled until InitializeGUI has built the category buttons.
                btnSubmit.IsEnabled = false;

                string[] args = Environment.GetCommandLineArgs();

                // args[0] is the program path, and args[1] is taken as the quote number unless it
                // contains @. For example, the arguments 10452 and jdoe give quote 10452 and user
                // name jdoe.
                if (args.Length > 1 && !args[1].Contains("@"))
                {
                    Shared.QuoteNumber = args[1];
                }

                if (args.Length > 2)
                {
                    sProQuoteUserName = args[2];
                }

                // A missing argument and the literal text null both count as no quote; the app
                // then shuts down with exit code 0 instead of showing the form.
                if (Shared.QuoteNumber == null || Shared.QuoteNumber == "null")
                {
                    DisplayMessage("Please have a quote open, and save it if you haven't already.\n\nQuote Help will now close." , MessageBoxImage.Error, "EvtaNia");
                    System.Windows.Application.Current.Shutdown(0);
                }
                else
                {
                    // Starts with the tasks column at 25 pixels and the form taking the rest;
                    // ExpandWindow and Window_Expanded widen the tasks column later.
                    MainWindowGrid.ColumnDefinitions[1].Width = new GridLength(25, GridUnitType.Pixel);
                    MainWindowGrid.ColumnDefinitions[0].Width = new GridLength(100, GridUnitType.Star);
                    this.Title = "EvtaNia - Quote #" + Shared.QuoteNumber;

                    dtUsers.Columns.Add("UserName", Type.GetType("System.String"));
                    dtUsers.Columns.Add("ID", Type.GetType("System.String"));       
                    

                    // Order matters: LoadSettings may change the temp file name that
                    // LoadMilenixTempData reads through UserTempFilePath.
                    LoadSettings();                    
                    LoadMilenixTempData();

                    // Falls back to the lower-cased command-line user name when the temp file gave
                    // no UserName element.
                    if (string.IsNullOrEmpty(Shared.User_UserName))
                    {
                        Shared.User_UserName = sProQuoteUserName.ToLower();
                    }                    
                    // Recorded after the layout setup so that ShrinkWindow can return to this
                    // width.
                    dWindowWidthMinimum = this.Width;
                }
            }
            catch (Exception ex)
            {
                MessageBox.Show(ex.ToString());
                Close();
            }
        }

        private void MainWindow_Loaded(object sender, EventArgs e)
        {            
            // Replaces the initial Loading... text while Init talks to the remote services.
            lblLoading.Content = "Synchronizing...";

            // ConfigureAwait(false) lets the completion callback run off the UI thread, so
            // Dispatcher.Invoke moves InitializeGUI back onto it. Init handles its own errors, so
            // this callback is reached after both success and failure.
            Init().ConfigureAwait(false).GetAwaiter().OnCompleted(()=> {
                Dispatcher.Invoke(() => {
                    InitializeGUI();
                }) ;
            });
            
        }

        private void LoadSettings()
        {
            try
            {
                // With no config file nothing below runs, no exception is raised, and the CRM host
                // and path stay empty.
                if(System.IO.File.Exists(sConfigENC))
                {
                    TormeVex.Security.Encryption EncryptionService = new TormeVex.Security.Encryption();
                    string xmlInput = EncryptionService.Decrypt(sConfigENC);
                    XElement oMilenixConfig = XElement.Parse(xmlInput);

                    // Takes every element whose parent is an Application element keyed QuoteHelp.
                    // Each setting is identified by the name of its first attribute, and that
                    // attribute's value becomes the setting; for example, an element whose first
                    // attribute is SuccessMessage replaces the default success text.
                    IEnumerable<XElement> AppSettings = from node in oMilenixConfig.Descendants()
                                                        where node.Parent.Name == "Application" && node.Parent.Attribute("Key") != null && node.Parent.Attribute("Key").Value == "QuoteHelp"
                                                        select node;
                    foreach(XElement AppSetting in AppSettings)
                    {
                        switch (AppSetting.FirstAttribute.Name.LocalName)
                        {
                            case "MilenixTempDataFileName":
                                sMilenixTempData = AppSetting.FirstAttribute.Value;
                                break;
                            case "SuccessMessage":
                                _SuccessMessage = AppSetting.FirstAttribute.Value;
                                break;
                            case "CRMQuoteHelpContentType":
                                sContentType = AppSetting.FirstAttribute.Value;
                                break;
                            default:
                                break;
                        }
                    }

                    // Reads only Site elements directly under SharePointSites; when several are
                    // keyed CRM, the last one read wins.
                    IEnumerable<XElement> Sites = from node in oMilenixConfig.Descendants()
                                                       where node.Parent.Name == "SharePointSites" && node.Name == "Site"
                                                       select node;

                    foreach(XElement node in Sites)
                    {
                        if(node.Attribute("Key")?.Value== "CRM")
                        {
                            // For example, a Url whose path is /sites/crm/ yields its host name
                            // and the trimmed path sites/crm, which is the form passed to GetSite
                            // in Init.
                            Uri sitesUri = new Uri(node.Attribute("Url").Value);
                            CRMHostName = sitesUri.Host;
                            CRMRelativeUrl = sitesUri.AbsolutePath.Trim('/');

                        }
                    }

                    // Throws when no CRM site was found; the catch below reports it and closes the
                    // window.
                    if(String.IsNullOrEmpty(CRMHostName) || String.IsNullOrEmpty(CRMRelativeUrl))
                    {
                        throw new Exception("CRM site not found.");
                    }

                    
                    // First throws when no config element has a SystemName attribute, and the
                    // catch reports that. The value taken is that element's first attribute,
                    // whatever its name.
                    var env = from node in oMilenixConfig.Descendants("config")
                              where node.Attribute("SystemName") != null
                              select node;

                    SystemName = env.First().FirstAttribute.Value;
                }                
            }
            catch(Exception ex)
            {
                MessageBox.Show("Error Loading Settings: " + ex.ToString());
                Close();
            }
        }

        private void LoadMilenixTempData()
        {
            // Null when the temp file does not exist, in which case the whole load is skipped.
            string sCurrentUserFilePath = UserTempFilePath;
            try
            {
                if ( !String.IsNullOrEmpty(sCurrentUserFilePath))
                {
                    TormeVex.Security.Encryption EncryptionService = new TormeVex.Security.Encryption();
                    string xmlInput = EncryptionService.Decrypt(sCurrentUserFilePath);
                    // Read xml file
                    XElement root = XElement.Parse(xmlInput);
                    // Finds the Quote element whose QuoteNumber attribute equals the quote from
                    // the command line; a quote absent from the file ends the app.
                    XElement currentQuote = root.Descendants()
                        .Where(node => node.Name == "Quote" && node.Attribute("QuoteNumber").Value == Shared.QuoteNumber)
                        .FirstOrDefault();

                    if (currentQuote == null)
                    {
                        DisplayMessage(String.Format("Quote data pertaining to this quote ({0}) not found. Please contact support.", Shared.QuoteNumber), MessageBoxImage.Error, "EvtaNia");                        
                        System.Windows.Application.Current.Shutdown(0);
                        return;
                    }
                    
                    // Reads every element whose parent is named User. The user name and email are
                    // lower-cased, so the email filter in GetCurrentUser sends a lower-case value.
                    var UserInfo = root.Descendants().Where(node => node.Parent.Name == "User");
                    foreach (var node in UserInfo)
                    {
                        switch (node.Name.LocalName)
                        {
                            case "UserName":
                                Shared.User_UserName = node.Value.ToLower();
                                break;
                            case "FullName":
                                Shared.User_FullName = node.Value;
                                break;
                            case "Email":
                                Shared.User_Email = node.Value.ToLower();
                                break;
                            default:
                                break;
                        }
                    }
                    
                    // QuoteID later identifies the quote item in GetCurrentQuote, and ClientID
                    // finds the company in GetCurrentClient.
                    foreach (var att in currentQuote.Attributes())
                    {
                        switch (att.Name.LocalName)
                        {
                            case "QuoteID":
                                Shared.QuoteID = att.Value;
                                break;
                            case "ClientID":
                                Shared.ClientID = att.Value;
                                break;
                            default:
                                break;
                        }
                    }

                    // Walks all descendants of the quote, so a matching element is read at any
                    // depth and a repeated element overwrites the earlier value.
                    foreach (var item in currentQuote.Descendants())
                    {
                        switch (item.Name.LocalName)
                        {
                            case "QuoteAccountNumber":
                                Shared.QuoteAccountNumber = item.Value;
                                break;
                            case "QuoteAccountBillState":
                                Shared.QuoteAccountStateAbbreviated = item.Value;
                                break;
                            case "QuoteShippingBranchName":
                                // The value Mixed is replaced by both location names joined with
                                // the ;# separator before the wrapping below.
                                if (item.Value != "Mixed")
                                    Shared.QuoteLocation = item.Value;
                                else
                                    Shared.QuoteLocation = "Bradedor;#Manawa";

                                // Wraps the location in ";#" separators, e.g. "Bradedor" becomes
                                // ";#Bradedor;#" and "Mixed" becomes ";#Bradedor;#Manawa;#". GetTeam
                                // strips every ";#" before matching, so a mixed quote collapses to
                                // "WAUSAUMANAWA", which matches no named case and falls to the
                                // default branch.
                                Shared.QuoteLocation = String.Format(";#{0};#", Shared.QuoteLocation);
                                break;
                            case "QuoteSeries":
                                // Appends each Series value, so Shared.QuoteSeries holds every
                                // series on the quote for the check in GetTeam.
                                foreach (var series in item.Descendants("Series"))
                                {
                                    Shared.QuoteSeries.Add(series.Value);
                                }
                                break;
                            default:
                                break;
                        }
                    }
                }

            }
            catch (Exception ex)
            {
                // A failure to decrypt or parse is shown in full and the window closes.
                MessageBox.Show("Error loading quote data: " + ex.ToString());
                Close();
            }
        }

        private void CloseApp()
        {
            System.Windows.Application.Current.Shutdown();
        }

        private void InitializeGUI()
        {
            // Runs on the UI thread through the dispatcher. Each category becomes a wrapping radio
            // button, and its Tag holds the item ID as an int that GetSelectedType reads back.
            foreach (ListItem category in Categories)
            {
                System.Windows.Controls.RadioButton rbTemp = new System.Windows.Controls.RadioButton();

                System.Windows.Controls.TextBlock lblTemp = new System.Windows.Controls.TextBlock()
                {
                    TextWrapping = TextWrapping.WrapWithOverflow,
                    Text = (string)category.Fields.AdditionalData["Title"]
                };

                rbTemp.Content = lblTemp;

                // int.Parse throws if an ID is not numeric, and this loop is outside the try
                // below.
                rbTemp.Tag = int.Parse(category.Id);
                rbTemp.Height = 35;

                stkOptions.Children.Add(rbTemp);
            }

            try
            {
                // Enables submission and starts the fade that removes the overlay.
                btnSubmit.IsEnabled = true;
                LoadingFinished();
            }
            catch (Exception ex)
            {
                DisplayMessage("Error Initializing. Please contact ProQuote Support. \n\n" + ex.Message, MessageBoxImage.Error, "Quote Help Error");
                Dispatcher.Invoke(() => {
                    CloseApp();
                });
            }
        }

        private async Task Init()
        {
            try
            {
                // The site and tasks list are resolved first because every later call uses
                // Shared.SiteId, and CreateTask and FillExistingTasks use Shared.TasksList.
                Shared.SiteId = (await _GraphAPI.GetSite(CRMRelativeUrl, CRMHostName)).Id;
                Shared.TasksList = await _GraphAPI.GetListByTitle(Shared.SiteId, "Customer Support Tasks");                
                await LoadSettingsFromExtranet();
            }
            catch (Exception ex)
            {
                // Catches failures from the site and list lookups and from GetCurrentUser and
                // GetCurrentQuote, which do not catch their own, then shuts down on the UI thread.
                DisplayMessage("Error connecting to web service. Please contact ProQuote Support. \n\n" + ex.Message, MessageBoxImage.Error, "Quote Help Error");
                Dispatcher.Invoke(() => {
                    CloseApp();
                });
            }
        }
        
        private async Task GetCRMTypes()
        {
            try
            {
                // Fetches only categories flagged to show in quotes, ordered by title, at most 10.
                List categoriesList = await _GraphAPI.GetListByTitle(Shared.SiteId, "Customer Support Task Categories");
                Categories = await _GraphAPI.GetListItems(Shared.SiteId, categoriesList.Id, filter: "fields/Show_x0020_in_x0020_Quote_x0020_ eq 1", select: "fields($select=ID,Title)", orderBy: "fields/Title", top: 10);
            }
            catch (Exception ex)
            {
                DisplayMessage("Error reteiving categories. Please contact ProQuote Support. \n\n" + ex.Message, MessageBoxImage.Error, "Quote Help Error");
                Dispatcher.Invoke(() => {
                    CloseApp();
                });
            }
}

        private async Task GetCRMTeams()
        {
            try
            {
                List teamsList = await _GraphAPI.GetListByTitle(Shared.SiteId, "Customer Support Teams");
                // Fetches up to 100 teams ordered by title, with only ID and Title.
                Teams = await _GraphAPI.GetListItems(Shared.SiteId, teamsList.Id, select: "fields($select=ID,Title)", orderBy: "fields/Title", top: 100);
            }
            catch (Exception ex)
            {
                DisplayMessage("Error reteiving teams. Please contact ProQuote Support. \n\n" + ex.Message, MessageBoxImage.Error, "Quote Help Error");
                Dispatcher.Invoke(() => {
                    CloseApp();
                });
            }
        }

        private async Task GetCurrentUser()
        {
            // Looks up contact-email items whose Email equals the user's email. Single quotes are
            // doubled for the OData string literal, so O'Neil becomes O''Neil.
            var EmailsList = await _GraphAPI.GetListByTitle(Shared.SiteId, "CRM Contact Emails");
            var emailItems = await _GraphAPI.GetListItems(Shared.SiteId, EmailsList.Id,
                select: $"fields($select=ID,Title,Email,{String.Join(",", new[] { "Associated_x0020_Contacts" })})",
                filter: $"fields/Email eq '{Shared.User_Email?.Replace("'", "''")}'");
            // Keeps only items that carry the associated-contacts field; the first one's lookup ID
            // becomes the contact sent with the task. When none match, User_ContactID keeps its
            // previous value.
            var accounts = emailItems.Where(emailItem => emailItem.Fields.AdditionalData.ContainsKey("Associated_x0020_Contacts"));

            if (accounts.Any())
            {
                Shared.User_ContactID = int.Parse((string)accounts.First().Fields.AdditionalData["Associated_x0020_ContactsLookupId"]);
            }
        }

        private async Task GetCurrentClient()
        {
            try
            {
                // Finds at most one company whose ClientID0 equals the quote's client ID, and
                // records its item ID and the team names for both locations.
                var companyList = await _GraphAPI.GetListByTitle(Shared.SiteId, "Companies");                
                var sharepointCompany = await _GraphAPI.GetListItems(Shared.SiteId, companyList.Id,
                select: $"fields($select=ID,Bradedor_x0020_Customer_x0020_Supp,Manawa_x0020_Customer_x0020_Supp)",
                filter: $"fields/ClientID0 eq '{Shared.ClientID?.Replace("'", "''")}'",
                top: 1);

                if (sharepointCompany.Any())
                {
                    Shared.CompanySharePointID = int.Parse(sharepointCompany.First().Id);
                    // Each team name is read only when the company item has that key.
                    if (sharepointCompany.FirstOrDefault(c => c.Fields.AdditionalData.ContainsKey("Bradedor_x0020_Customer_x0020_Supp")) != null)
                        Shared.BradedorCRMTeam = (string)sharepointCompany.FirstOrDefault(c => c.Fields.AdditionalData.ContainsKey("Bradedor_x0020_Customer_x0020_Supp")).Fields.AdditionalData["Bradedor_x0020_Customer_x0020_Supp"];
                    if (sharepointCompany.FirstOrDefault(c => c.Fields.AdditionalData.ContainsKey("Manawa_x0020_Customer_x0020_Supp")) != null)
                        Shared.ManawaCRMTeam = (string)sharepointCompany.FirstOrDefault(c => c.Fields.AdditionalData.ContainsKey("Manawa_x0020_Customer_x0020_Supp")).Fields.AdditionalData["Manawa_x0020_Customer_x0020_Supp"];
                }
            }
            catch { }

            // A team name the company did not supply falls back to a fixed title; GetTeam matches
            // these titles against Teams.
            if (Shared.BradedorCRMTeam == null)
                Shared.BradedorCRMTeam = "Customer Support";

            if (Shared.ManawaCRMTeam == null)
                Shared.ManawaCRMTeam = "Manawa Customer Support";

            // Always set, whatever the company lookup returned.
            Shared.VistaLuxeALTeam = "VistaLuxe AL";
        }

        private async Task GetCurrentQuote()
        {
            try
            {
                // Finds the quote item whose title equals QuoteID; if there is none, one is
                // created so that tasks have a quote item to link to.
                var QuotesList = await _GraphAPI.GetListByTitle(Shared.SiteId, "Quotes");

                var quotes = await _GraphAPI.GetListItems(Shared.SiteId, QuotesList.Id,
                select: "fields($select=ID)",
                filter: $"fields/Title eq '{Shared.QuoteID?.Replace("'", "''")}'",
                top: 1);

                if (quotes.Count > 0)                
                    Shared.QuoteSharePointID = int.Parse(quotes.First().Id);
                else
                {
                    // The new quote item carries QuoteID as its title, the quote number, and a
                    // fixed early last-modified value.
                    ListItem item = new ListItem
                    {
                        Fields = new FieldValueSet
                        {
                            AdditionalData = new Dictionary<string, object>()
                            {
                                {"Title", Shared.QuoteID },                                
                                {"Quote_x0020_Number", Shared.QuoteNumber },
                                {"Quote_x0020_Last_x0020_Modified", new DateTime(2000, 1, 1) }
                            }
                        }
                    };

                    // On a system named TEST, ignoring case, the stored number gets a prefix; for
                    // example 10452 becomes TEST_10452.
                    if(String.Equals(SystemName, "TEST", StringComparison.InvariantCultureIgnoreCase))
                    {
                        item.Fields.AdditionalData["Quote_x0020_Number"] = $"TEST_{Shared.QuoteNumber}";
                    }

                    item = await _GraphAPI.AddListItem(Shared.SiteId, "Quotes", item);
                    Shared.QuoteSharePointID = int.Parse(item.Id);
                }
            }
            catch (Exception ex)
            {
                // Wraps the error with the original as inner exception and lets Init report it.
                throw new Exception($"Error retrieving quote. \n\nPlease contact support.\n\nDetails:\n{ex.Message}", ex);
            }
        }

        /// <summary>
        /// Each call is awaited before the next starts. GetCurrentClient and GetCurrentQuote fill
        /// in the team names and quote item ID that CreateTask and FillExistingTasks need later.
        /// </summary>
        private async Task LoadSettingsFromExtranet()
        {            
            await GetCurrentUser();
            await GetCurrentClient();
            await GetCRMTypes();
            await GetCurrentQuote();
            await GetCRMTeams();
        }

        private async Task FillExistingTasks(bool Overwrite = false)
        {
            // Later calls reuse the cached table unless Overwrite is true.
            if (!Overwrite && Shared.ExistingTasks != null)
                return;

            // Fetches up to 100 tasks linked to this quote's item, newest first, with only the
            // fields the tasks view shows.
            var tasksList = await _GraphAPI.GetListItems(Shared.SiteId, Shared.TasksList.Id,
                select: $"fields($select=Id,Created,Modified,{String.Join(",", new[] { "CS_x0020_Tasks_x0020_Status", "CS_x0020_Tasks_x0020_Contact", "AssignedTo", "Body", "CS_x0020_Tasks_x0020_Category", "CS_x0020_Tasks_x0020_Tracking_x0" })})",
                filter: $"fields/{"Associated_x0020_Quote"}LookupId eq {Shared.QuoteSharePointID}",
                orderBy: "fields/Created desc",
                top: 100
                );

            // Columns are created on demand from each item's field names and typed after the first
            // value seen; rows added earlier hold DBNull in columns added after them.
            Shared.ExistingTasks = new DataTable();
            Shared.ExistingTasks.Columns.Add(new DataColumn("ID", typeof(int)));
            foreach (ListItem item in tasksList)
            {                
                DataRow currentRow = Shared.ExistingTasks.Rows.Add();
                currentRow["ID"] = int.Parse(item.Id);
                foreach (var prop in item.Fields.AdditionalData)
                {
                    if (!Shared.ExistingTasks.Columns.Contains(prop.Key))
                        Shared.ExistingTasks.Columns.Add(new DataColumn(prop.Key, prop.Value.GetType()));

                    currentRow[prop.Key] = prop.Value;
                }
            }
        }

        private void LoadingFinished()
        {
            // Clearing the text first means only the blank overlay is seen fading.
            lblLoading.Content = "";
            // Fades the overlay's opacity from 1 to 0 over 400 ms, and the bound label follows it.
            DoubleAnimation animation = new DoubleAnimation
            {
                From = 1,
                To = 0,
                Duration = new System.Windows.Duration(TimeSpan.FromMilliseconds(400))
            };

            stForm = new Storyboard();
            stForm.Children.Add(animation);
            Storyboard.SetTarget(animation, recLoading);
            Storyboard.SetTargetProperty(
            animation,
            new PropertyPath(UIElement.OpacityProperty));

            // The elements are removed only after the fade, so the overlay stays visible for the
            // whole animation.
            stForm.Completed += LoadingFinished_Completed;
            stForm.Begin();
        }

        private void LoadingFinished_Completed(object sender, EventArgs e)
        {
            MainWindowGrid.Children.Remove(recLoading);
            MainWindowGrid.Children.Remove(lblLoading);
        }

        private void ExpandWindow()
        {
            // Gives the tasks column a star share and pins the form column at its current pixel
            // width, so growing the window widens only the tasks column.
            MainWindowGrid.ColumnDefinitions[1].Width = new GridLength(50, GridUnitType.Star);
            MainWindowGrid.ColumnDefinitions[0].Width = new GridLength(MainWindowGrid.ColumnDefinitions[0].ActualWidth, GridUnitType.Pixel);
            // Grows from the current width to the starting width plus 510; for example, 450
            // becomes 960.
            DoubleAnimation animation = new DoubleAnimation
            {
                From = Width,
                To = dWindowWidthMinimum + 510,
                DecelerationRatio = 1,
                Duration = new System.Windows.Duration(TimeSpan.FromMilliseconds(400))
            };

            stForm = new Storyboard();
            stForm.Children.Add(animation);
            Storyboard.SetTarget(animation, this);
            Storyboard.SetTargetProperty(
            animation,
            new PropertyPath(FrameworkElement.WidthProperty));

            // Window_Expanded runs when this animation ends.
            stForm.Completed += Window_Expanded;
            btnToggleTasks.Content = "Click to Hide Existing Tasks";
            bWindowExpanded = true;

            stForm.Begin();
        }

        private void ShrinkWindow()
        {
            // Animates back to the width recorded at construction; the column widths set by
            // ExpandWindow stay as they are.
            DoubleAnimation animation = new DoubleAnimation
            {
                From = Width,
                To = dWindowWidthMinimum,
                DecelerationRatio = 1,
                Duration = new System.Windows.Duration(TimeSpan.FromMilliseconds(400))
            };

            stForm = new Storyboard();
            stForm.Children.Add(animation);
            Storyboard.SetTarget(animation, this);
            Storyboard.SetTargetProperty(
            animation,
            new PropertyPath(FrameworkElement.WidthProperty));
            btnToggleTasks.Content = "Click to Show Existing Tasks";

            bWindowExpanded = false;
            stForm.Begin();
        }

        /// <summary>
        /// Sets the tasks column's star width again once the widening animation has finished.
        /// </summary>
        private void Window_Expanded(object sender, EventArgs e)
        {
            MainWindowGrid.ColumnDefinitions[1].Width = new GridLength(50, GridUnitType.Star);
        }        

        private void BuildTasksView()
        {
            // Stays null when the first fetch failed before creating the table; the list then gets
            // its columns but no rows.
            if (Shared.ExistingTasks != null)
            {
                foreach (DataRow r in Shared.ExistingTasks.Rows)
                {
                    // Rewrites Created as a short date plus a short time, parsed from its current
                    // text, for every row on every call.
                    r["Created"] = DateTime.Parse(r["Created"].ToString()).ToShortDateString() + " "+ DateTime.Parse(r["Created"].ToString()).ToShortTimeString();
                }

                lstTasks.DataContext = Shared.ExistingTasks;
                lstTasks.ItemsSource = Shared.ExistingTasks.Rows;
                lstTasks.Focusable = false;
            }            

            GridView view = new GridView();

            // Each binding uses an indexer path, so [Created] reads the row's Created column by
            // name.
            view.Columns.Add(new GridViewColumn { DisplayMemberBinding = new System.Windows.Data.Binding("[Created]"), Header = "Created" });
            view.Columns.Add(new GridViewColumn { DisplayMemberBinding = new System.Windows.Data.Binding(String.Format("[{0}]", "CS_x0020_Tasks_x0020_Status")), Header= "Status" });
            view.Columns.Add(new GridViewColumn { DisplayMemberBinding = new System.Windows.Data.Binding(String.Format("[{0}]", "CS_x0020_Tasks_x0020_Tracking_x0")), Header = "Tracking Number" });
            view.Columns.Add(new GridViewColumn { DisplayMemberBinding = new System.Windows.Data.Binding(String.Format("[{0}]", "CS_x0020_Tasks_x0020_Contact")), Header = "Submitter" });
            view.Columns.Add(new GridViewColumn { DisplayMemberBinding = new System.Windows.Data.Binding(String.Format("[{0}]", "CS_x0020_Tasks_x0020_Category")), Header = "Category" });
            

            lstTasks.View = view;
        }

        private int? GetSelectedType()
        {
            // Returns the Tag of the first checked radio button, which is the category ID set in
            // InitializeGUI, or null when none is checked.
            foreach (System.Windows.Controls.Control category in stkOptions.Children)
            {
                if (category is System.Windows.Controls.RadioButton && ((System.Windows.Controls.RadioButton)category).IsChecked == true)
                {                    
                    return (int?)category.Tag;
                }
            }

            return null;
        }

        private int? GetTeam(string Type = "")
        {
            // A series matching either AL name, ignoring case, replaces the quote location in
            // Shared with VLAL, so the VLAL case below is taken.
            if ((Shared.QuoteSeries.Any(x => string.Equals(x, "VistaLuxe AL", StringComparison.OrdinalIgnoreCase) || string.Equals(x, "VistaLuxe Collection AL", StringComparison.OrdinalIgnoreCase))))
            {
                Shared.QuoteLocation = "VLAL";
            }
            // Type defaults to empty, and an empty string contains none of these words, so the
            // call from CreateTask never takes this branch.
            if (Type.Contains("Level II") || Type.Contains("IT") || Type.Contains("Technical"))
            {
                return int.Parse((Teams.First(team => string.Equals((string)team.Fields.AdditionalData["Title"], "IT", StringComparison.InvariantCultureIgnoreCase))).Id);
            }
            else
            {
                // Removes the ";#" separators and upper-cases the rest, so ";#Bradedor;#" matches
                // "BRADEDOR". Each branch uses First, which throws if no team in Teams has that
                // title.
                switch (Shared.QuoteLocation.Replace(";#", "").ToUpper().Trim())
                {
                    case "VLAL":
                        return int.Parse((Teams.First(team => string.Equals((string)team.Fields.AdditionalData["Title"], Shared.VistaLuxeALTeam, StringComparison.InvariantCultureIgnoreCase))).Id);                        
                    case "BRADEDOR":
                        return int.Parse((Teams.First(team => string.Equals((string)team.Fields.AdditionalData["Title"], Shared.BradedorCRMTeam, StringComparison.InvariantCultureIgnoreCase))).Id);
                    case "MANAWA":
                        return int.Parse((Teams.First(team => string.Equals((string)team.Fields.AdditionalData["Title"], Shared.ManawaCRMTeam, StringComparison.InvariantCultureIgnoreCase))).Id);
                    // Any other location uses the same team as the MANAWA case.
                    default:
                        return int.Parse((Teams.First(team => string.Equals((string)team.Fields.AdditionalData["Title"], Shared.ManawaCRMTeam, StringComparison.InvariantCultureIgnoreCase))).Id);
                }
            }
        }

        private void btnSubmit_Click(object sender, RoutedEventArgs e)
        {
            string description = "";
            // The title is the quote number, a dash and Quote Help; for example, 10452 - Quote
            // Help.
            string title = string.Format("{0} - {1}", Shared.QuoteNumber, "Quote Help");

            // TextRange reads the whole rich text document as plain text; after trimming,
            // whitespace alone counts as empty.
            description += new System.Windows.Documents.TextRange(txtDescription.Document.ContentStart, txtDescription.Document.ContentEnd).Text.Trim();

            // A category must be chosen before the description is checked.
            int? type = GetSelectedType();

            if(type==null)
            {
                DisplayMessage("Please select a reason before submitting.", System.Windows.MessageBoxImage.Error, "Incomplete Request");
                return;
            }

            if (description == "")
            {
                DisplayMessage("Please fill out a detailed description before submitting.", System.Windows.MessageBoxImage.Error, "Incomplete Request");
                return;
            }

            if (title.Length == 0)
            {
                DisplayMessage("Please give your question a title before submitting.", System.Windows.MessageBoxImage.Error, "Incomplete Request");
                return;
            }

            //past all type checks
            btnSubmit.IsEnabled = false;

            // The task is started and never awaited. CreateTask handles submission errors, re-enables
            // the button and shuts the app down on success. The continuation reports any other error
            // and re-enables the button.
            ConfiguredTaskAwaitable task = CreateTask(title, description, type).ConfigureAwait(false);
            // OnCompleted runs the callback once CreateTask finishes, and GetResult rethrows any
            // exception that escaped it.
            ConfiguredTaskAwaitable.ConfiguredTaskAwaiter awaiter = task.GetAwaiter();
            awaiter.OnCompleted(() => 
            {
                try
                {
                    awaiter.GetResult();
                }
                catch (Exception ex)
                {
                    DisplayMessage("An error occurred during submission.\n\n Please contact ProQuote Support for further assistance.\n\n Error Details:\n" + ex.Message, MessageBoxImage.Error);
                    Dispatcher.Invoke(() => { btnSubmit.IsEnabled = true; });
                }
            });

        }

        private async Task<string> GetNewTrackingNumber()
        {
            using (var client = new HttpClient())
            {

                client.BaseAddress = new Uri("https://webservices.company.example/MilenixReportsWCF/crm.svc/");
                // Asks the service for a new number for the current environment, passing
                // SystemName as Env.
                HttpResponseMessage httpRes = await client.SendAsync(new HttpRequestMessage(HttpMethod.Get, "GetNewTrackingNumber?Env="+ SystemName));

                if (httpRes.IsSuccessStatusCode)
                {
                    // The first descendant of the XML reply must be named
                    // GetNewTrackingNumberResult, and its text is the number.
                    XElement root = XElement.Parse(await httpRes.Content.ReadAsStringAsync());
                    XElement result = root.Descendants().First();
                    if (result.Name.LocalName == "GetNewTrackingNumberResult")
                    {
                        return result.Value;
                    }
                    else
                    {
                        throw new Exception("Unexpected response from web service: " + result.Name.LocalName);
                    }
                }
                else
                {
                    // A non-success status throws; CreateTask catches this and shows its own
                    // message.
                    throw new Exception("An error occurred while trying to obtain a new tracking number. Please try again.");
                }

            }
        }

        private async Task CreateTask(string Title, string Description, int? Category)
        {
            string trackingNum;
            try
            {
                // A failed lookup ends the submission here, with the button enabled again.
                trackingNum = await GetNewTrackingNumber();
            }
            catch
            {
                Dispatcher.Invoke(() => { btnSubmit.IsEnabled = true; });
                DisplayMessage("An error occurred obtaining a tracking number.\n\n Please contact ProQuote Support for further assistance.", MessageBoxImage.Error);
                return;
            }

            

            // Fields ending in LookupId carry item IDs, and the paired @odata.type Edm.Int32
            // entries mark them as integers. New tasks get status lookup 1 and the team from
            // GetTeam. First throws if the list has no content type named sContentType, and that
            // error reaches the callback in btnSubmit_Click.
            ListItem item = new ListItem()
            {
                ContentType = new ContentTypeInfo
                {
                    Id = (Shared.TasksList.ContentTypes.First(type => type.Name == this.sContentType)).Id
                },                
                Fields = new FieldValueSet()
                {
                    AdditionalData = new Dictionary<string, object>()
                    {
                        {"CS_x0020_Tasks_x0020_CategoryLookupId@odata.type", "Edm.Int32"},
                        {"CS_x0020_Tasks_x0020_CategoryLookupId", Category.Value},
                        {"Title", Title },
                        {"CS_x0020_Tasks_x0020_Tracking_x0", trackingNum },
                        {"CS_x0020_Tasks_x0020_StatusLookupId@odata.type", "Edm.Int32" },
                        {"CS_x0020_Tasks_x0020_StatusLookupId", 1 },
                        {"Body", Description },
                        {"Associated_x0020_QuoteLookupId@odata.type", "Edm.Int32"},
                        {"Associated_x0020_QuoteLookupId",Shared.QuoteSharePointID },                        
                        {"CS_x0020_Tasks_x0020_ContactLookupId@odata.type", "Edm.Int32"},
                        {"CS_x0020_Tasks_x0020_ContactLookupId",Shared.User_ContactID },
                        {"Assigned_x0020_TeamLookupId@odata.type", "Edm.Int32"},
                        {"Assigned_x0020_TeamLookupId",GetTeam() },
                        {"Quote_x0020_Number", Shared.QuoteNumber }                        
                    }
                },
                
            };

            // QuoteID is added only when the tasks list has a column of that name.
            if (Shared.TasksList.Columns.Any(col => col.Name == "QuoteID"))
            {
                item.Fields.AdditionalData.Add("QuoteID", Shared.QuoteSharePointID);
            }

            // The company lookup is sent only when GetCurrentClient found a company, which sets an
            // ID above zero.
            if (Shared.CompanySharePointID > 0)
            {
                item.Fields.AdditionalData.Add("Associated_x0020_CompanyLookupId@odata.type", "Edm.Int32");
                item.Fields.AdditionalData.Add("Associated_x0020_CompanyLookupId", Shared.CompanySharePointID);
            }

            try
            {
                // On success the app shows the message and shuts down; on failure the button is
                // enabled again so the user can retry.
                await _GraphAPI.AddListItem(Shared.SiteId, Shared.TasksList.Id, item);
                DisplayMessage(_SuccessMessage, MessageBoxImage.Information);
                System.Windows.Application.Current.Shutdown(0);
            }
            catch (Exception ex)
            {
                DisplayMessage("An error occurred during submission.\n\n Please contact ProQuote Support for further assistance.\n\n Error Details:\n" + ex.Message, MessageBoxImage.Error);
                Dispatcher.Invoke(() => { btnSubmit.IsEnabled = true; });
            }
        }

        private void DisplayMessage(string sMessage, MessageBoxImage oIcon, string sTitle = "EvtaNia")
        {
            MessageBox.Show(sMessage, sTitle, MessageBoxButton.OK, oIcon);
        }

        private void lstTasks_MouseDoubleClick(object sender, System.Windows.Input.MouseButtonEventArgs e)
        {
        }

        private void btnToggleTasks_Click(object sender, RoutedEventArgs e)
        {
            // Opening starts the task fetch, which is cached after the first success, and expands
            // the window at once; the list fills when the fetch completes. Closing only shrinks
            // the window.
            if (!bWindowExpanded)
            {
                // The fetch is not awaited. Its completion callback reports any error and then
                // builds the view on the UI thread, even after a failure.
                var fillAwaiter = FillExistingTasks().ConfigureAwait(false).GetAwaiter();
                fillAwaiter.OnCompleted(() =>
                {
                    try
                    {
                        fillAwaiter.GetResult();
                    }
                    catch (Exception ex)
                    {
                        DisplayMessage("Error retrieving existing tasks. Please contact ProQuote Support. \n\n" + ex.Message, MessageBoxImage.Error, "Quote Help Error");
                    }
                    Dispatcher.Invoke(() =>
                    {
                        BuildTasksView();
                    });
                });

                ExpandWindow();                
            }
            else
            {
                ShrinkWindow();
            }
        }

        /// <summary>
        /// Builds an empty namespace manager over the name table of the node's owning document, so
        /// Node must belong to an XmlDocument.
        /// </summary>
        private XmlNamespaceManager GetNamespaceManager(XmlNode Node)
        {
            return new XmlNamespaceManager(Node.OwnerDocument.NameTable);
        }
    }
}
