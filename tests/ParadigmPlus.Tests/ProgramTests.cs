using System;
using System.Collections.Generic;
using System.Data.SQLite;
using System.IO;
using System.Linq;
using System.Net;
using System.Net.Sockets;
using System.Windows.Forms;
using TormeVex;
using TormeVex.Quotation;
using WeltaRia;
using WeltaRia.ClientApplication;
using WeltaRia.ProgrammingPoints;
using Xunit;
using ZALDETIA.ApplicationConfiguration;
using ZALDETIA.ApplicationObject;
using ZALDETIA.CustomUIFramework;

[assembly: CollectionBehavior(DisableTestParallelization = true)]

namespace ParadigmPlus.Tests
{
    /// <summary>
    /// Starts the client as Base Camp's service and a user do: its folder (this one) holds
    /// BraberenIP.config, pointing the quote service at the web services' stand-in and naming the
    /// programming points below, and the local database Braberen.mdb. The stand-in's data folder holds
    /// the user demo (password s3cret) with its own and its group's security.
    /// </summary>
    public class ProgramTests : IDisposable
    {
        static readonly string ProgramFolder = Path.GetDirectoryName(typeof(ProgramTests).Assembly.Location);
        readonly string m_sData = Path.Combine(Path.GetTempPath(), "paradigmplus-webservices-" + Guid.NewGuid().ToString("N"));
        readonly Guid m_gUser = Guid.NewGuid();
        readonly HttpListener m_oServer;

        public ProgramTests()
        {
            int port = SoapService.FreePort();
            Directory.CreateDirectory(Path.Combine(m_sData, "Quotes"));
            m_oServer = new BaseCampWebServices.Program(m_sData).Start("http://127.0.0.1:" + port + "/");
            File.WriteAllText(Path.Combine(m_sData, "Users.xml"), "<Users><User Name=\"demo\" Password=\"s3cret\" ID=\"" + m_gUser + "\">"
                + "<Security><ZALDETIASecurity><OwnQuotes value=\"1\" /></ZALDETIASecurity></Security>"
                + "<Group Name=\"Sales\"><ZALDETIASecurity><CopyQuotes value=\"1\" /></ZALDETIASecurity></Group></User></Users>");
            File.WriteAllText(Path.Combine(ProgramFolder, "BraberenIP.config"), "<config><servers RemoteServer1=\"http://127.0.0.1:" + port
                + "\" QuoteService=\"/QuoteService.asmx\" /><settings ApplicationName=\"Quotes\" ProgrammingPointAssembly=\"ParadigmPlus.Tests\" "
                + "ProgrammingPointClass=\"ParadigmPlus.Tests.LaunchRecorder\" AllowUsageAsVendorSystem=\"true\" /></config>");
            File.WriteAllText(Path.Combine(ProgramFolder, "FENMERO_App.ver"), "3.5.1.0");
            // A new local database for each test: Form1 lists its quotes at the start.
            string sDatabase = Path.Combine(ProgramFolder, "Braberen.mdb");
            File.Delete(sDatabase);
            using (SQLiteConnection connection = new SQLiteConnection("Data Source=" + sDatabase))
            {
                connection.Open();
                new SQLiteCommand("PRAGMA user_version = 1", connection).ExecuteNonQuery();
            }
            LaunchRecorder.SignedInUser = Guid.Empty;
        }

        public void Dispose()
        {
            ThreadExceptionHandlers.Remove(typeof(Program));
            m_oServer.Close();
            File.Delete(Path.Combine(ProgramFolder, "BraberenIP.config"));
            Directory.Delete(m_sData, true);
        }

        [Fact]
        public void ColdStartSignsInAndRunsTheConfiguredProgrammingPoints()
        {
            // Started from another folder, the programming points still read their settings by name from the client folder (as CydeTro's do).
            string sCurrent = Environment.CurrentDirectory;
            Environment.CurrentDirectory = m_sData;
            try
            {
                Assert.Equal(0, Program.Main(new[] { "demo", "s3cret", "CS" }));
            }
            finally
            {
                Environment.CurrentDirectory = sCurrent;
            }
            Assert.Equal(m_gUser, LaunchRecorder.SignedInUser);
            Assert.True(LaunchRecorder.Security.Contains("OwnQuotes") && LaunchRecorder.Security.Contains("CopyQuotes"));
            Assert.True(LaunchRecorder.SettingsFound);
        }

        [Fact]
        public void AToolThatFailsWithoutTheServerIsShownAndTheClientGoesOn()
        {
            // Tools > Braberen Views reads the server database, which this configuration doesn't name: the exception its menu handler leaves
            // is shown in WinForms' dialog (Ignore), and the client stays (Mono ended it).
            string sConfig = Path.Combine(ProgramFolder, "BraberenIP.config");
            File.WriteAllText(sConfig, File.ReadAllText(sConfig).Replace(" AllowUsageAsVendorSystem=\"true\"", ""));
            Form1 oForm = null;
            int iStep = 0;
            bool bStillOpen = false;
            EventHandler oIdle = (s, e) =>
            {
                oForm = oForm ?? Application.OpenForms.OfType<Form1>().FirstOrDefault(f => f.Visible);
                if (oForm != null && iStep == 0 && ++iStep > 0)
                {
                    // As a click, from the window's message loop (its paint message).
                    PaintEventHandler oClick = null;
                    oClick = delegate { oForm.Paint -= oClick; oForm.Menu.MenuItems.Cast<MenuItem>().Single(m => m.Text == "&Tools").MenuItems[1].PerformClick(); };
                    oForm.Paint += oClick;
                    oForm.Invalidate();
                }
                else if (iStep == 2 && !Application.OpenForms.OfType<ThreadExceptionDialog>().Any() && ++iStep > 0)
                {
                    bStillOpen = !oForm.IsDisposed;
                    oForm.Close();
                }
            };
            Application.Idle += oIdle;
            int iExit = -1;
            List<string> lDialogs;
            try
            {
                lDialogs = MessageBoxCloser.Answer(() => iExit = Program.Main(new[] { "demo", "s3cret" }), oDialog =>
                {
                    iStep = oDialog is ThreadExceptionDialog ? 2 : iStep;
                    return oDialog is ThreadExceptionDialog ? DialogResult.Ignore : DialogResult.Cancel;
                });
            }
            finally
            {
                Application.Idle -= oIdle;
            }
            Assert.Equal(3, iStep);
            Assert.Single(lDialogs);
            Assert.True(bStillOpen);
            Assert.Equal(0, iExit);
        }

        [Fact]
        public void AWrongPasswordIsRefused()
        {
            // Base Camp's quiet run has no window to show why: the reason goes to the error stream.
            StringWriter oError = new StringWriter();
            TextWriter oStandardError = Console.Error;
            Console.SetError(oError);
            try
            {
                Assert.Equal(1, Program.Main(new[] { "demo", "wrong", "CS" }));
            }
            finally
            {
                Console.SetError(oStandardError);
            }
            Assert.Contains("Sign-in failed: BadUserNameOrPassword", oError.ToString());
            LoginState eState;
            Assert.Null(Program.SignIn(new clsApplicationConfiguration(null), "demo", "wrong", out eState));
            Assert.Equal(LoginState.BadUserNameOrPassword, eState);
            Assert.Equal(Guid.Empty, LaunchRecorder.SignedInUser);
        }

        [Fact]
        public void AnUnreachableServerIsReported()
        {
            m_oServer.Close();
            LoginState eState;
            Assert.Null(Program.SignIn(new clsApplicationConfiguration(null), "demo", "s3cret", out eState));
            Assert.Equal(LoginState.ServerUnavailable, eState);
        }

        [Fact]
        public void GarvaFensProgrammingPointsGiveTheCustomerMenuItsEntriesByTheUsersRights()
        {
            string sConfig = Path.Combine(ProgramFolder, "BraberenIP.config");
            File.WriteAllText(sConfig, File.ReadAllText(sConfig).Replace("\"ParadigmPlus.Tests\"", "\"GarvaFen\"").Replace("ParadigmPlus.Tests.LaunchRecorder", "GarvaFen.ProgrammingPoints")
                .Replace("AllowUsageAsVendorSystem=\"true\"", ""));
            File.WriteAllText(Path.Combine(m_sData, "Users.xml"), File.ReadAllText(Path.Combine(m_sData, "Users.xml"))
                .Replace("<OwnQuotes value=\"1\" />", "<CALRILIN_CanScheduleDelayedRelease value=\"1\" /><CNR_AccessToDiscountWindow value=\"1\" />"));
            LoginState eState;
            clsApplicationObject oAppObject = Program.SignIn(new clsApplicationConfiguration(null), "demo", "s3cret", out eState);
            AProgrammingPoints oProgrammingPoints = Program.LoadProgrammingPoints(oAppObject.AppConfig);
            Assert.IsType<GarvaFen.ProgrammingPoints>(oProgrammingPoints);
            oProgrammingPoints.BeforeLaunchBraberen(new BeforeLaunchBraberenInfo(oAppObject));

            using (Form1 oForm = new Form1(oAppObject, oProgrammingPoints))
            {
                oForm.Show();
                MenuItem oCustomer = oForm.Menu.MenuItems.Cast<MenuItem>().Single(m => m.Text == "&Customer");
                Assert.Equal(new[] { "Delayed Release", "Edit Discounts..." }, oCustomer.MenuItems.Cast<MenuItem>().Select(m => m.Text));
                // The discounts are edited in the Braberen database, which this configuration doesn't name.
                Assert.Equal("Can't find Braberen database.", MessageBoxCloser.Run(() => oCustomer.MenuItems[1].PerformClick()));
            }
        }

        [Fact]
        public void TheReportOptionsSavedInAnEarlierSessionAreTheSignedInUsers()
        {
            // The earlier session was started from another folder than this one: the preferences stay in the program's folder.
            string sCurrent = Environment.CurrentDirectory;
            try
            {
                Guid gReport = Guid.NewGuid();
                var oEarlier = new ZALDETIA.ApplicationPrefs.ApplicationPrefs { SelectedReportSettings = new ZALDETIA.ApplicationPrefs.ReportSettingsList() };
                oEarlier.SelectedReportSettings.SetReportSettings(gReport, "<Options Copies=\"2\" />");
                Environment.CurrentDirectory = m_sData;
                oEarlier.Save();

                Environment.CurrentDirectory = Path.GetTempPath();
                LoginState eState;
                clsApplicationObject oAppObject = Program.SignIn(new clsApplicationConfiguration(null), "demo", "s3cret", out eState);
                Assert.Equal("<Options Copies=\"2\" />", oAppObject.User.ApplicationPreferences.SelectedReportSettings[gReport]);
            }
            finally
            {
                Environment.CurrentDirectory = sCurrent;
                File.Delete(Path.Combine(ProgramFolder, "ApplicationPrefs.xml"));
            }
        }

        [Fact]
        public void Form1ShowsAndAVendorSystemDrivesItOverTcp()
        {
            LoginState eState;
            clsApplicationObject oAppObject = Program.SignIn(new clsApplicationConfiguration(null), "demo", "s3cret", out eState);
            using (Form1 oForm = new Form1(oAppObject, Program.LoadProgrammingPoints(oAppObject.AppConfig)))
            {
                oForm.Show();
                Assert.Equal("Quotes", oForm.Text);
                string sPort = File.ReadAllText(Path.Combine(ProgramFolder, oAppObject.VendorModePortFile)).Trim();
                IVendorRemoteInterface oVendor = (IVendorRemoteInterface)Activator.GetObject(typeof(IVendorRemoteInterface), "tcp://localhost:" + sPort + "/VendorSystem");
                Assert.True(oVendor.IsAlive());
                Assert.Equal("3.5.1.0", oVendor.GetVersion());

                // A quote the user changed on this machine goes to the server before the vendor gets it.
                clsQuotation oQuote = new clsQuotation { QuotationID = Guid.NewGuid(), ProjectName = "Lake house" };
                Assert.True(oAppObject.LocalDataAccess.AddSmartQuote(oQuote, m_gUser, false, LocalQuoteDirtyBit.Changed));
                // Then Form1 loads it without the UI and hands it back closed.
                QuoteClosedListener oListener = new QuoteClosedListener();
                oVendor.QuoteClosed += oListener.Closed;
                string sOutput;
                Assert.True(oVendor.RunFunction("<QuoteInputData Action=\"GetQuoteByID\" QuoteID=\"" + oQuote.QuotationID + "\" />", out sOutput));
                Assert.Contains("Lake house", File.ReadAllText(Path.Combine(m_sData, "Quotes", oQuote.QuotationID + ".xml")));
                Assert.Equal(LocalQuoteDirtyBit.ZALDETIASync, oAppObject.LocalDataAccess.GetQuoteDirtyBit(oQuote.QuotationID));
                Assert.False(oVendor.HasException);
                Assert.Contains("Lake house", oListener.OutputData);
                oVendor.QuoteClosed -= oListener.Closed;
                // Asked to edit it, Form1 opens it on screen (the call waits for the window's thread).
                System.Threading.Tasks.Task<bool> oEdit = System.Threading.Tasks.Task.Run(() => oVendor.RunFunction("<QuoteInputData Action=\"EditQuote\" QuoteID=\"" + oQuote.QuotationID + "\" />", out string sEditOutput));
                while (!oEdit.IsCompleted)
                    Application.DoEvents();
                Assert.True(oEdit.Result);
                Assert.Equal("Lake house -  (opened)", ((QuoteControl)oForm.Controls["m_oQuoteControl"]).SelectedTab.Text);
                // Closed on screen, it is handed back to the vendor's system.
                oVendor.QuoteClosed += oListener.Closed;
                oListener.OutputData = null;
                oForm.CloseQuote(oQuote.QuotationID);
                Assert.Contains("Lake house", oListener.OutputData);
                oVendor.QuoteClosed -= oListener.Closed;
                File.Delete(Path.Combine(ProgramFolder, oQuote.QuotationID.ToString()));
                // Asked to copy it, Form1 copies it (named in the new-quote form) and hands the copy back.
                oVendor.QuoteClosed += oListener.Closed;
                oListener.OutputData = null;
                System.Threading.Tasks.Task<bool> oCopy = System.Threading.Tasks.Task.Run(() => oVendor.RunFunction("<QuoteInputData Action=\"CopyQuote\" QuoteID=\"" + oQuote.QuotationID + "\" />", out string sCopyOutput));
                MessageBoxCloser.Answer(() => { while (!oCopy.IsCompleted) Application.DoEvents(); }, oDialog => oDialog is FormNewQuote ? DialogResult.OK : DialogResult.None);
                Assert.True(oCopy.Result);
                Assert.Contains("Lake house", oListener.OutputData);
                Assert.DoesNotContain(oQuote.QuotationID.ToString(), oListener.OutputData);
                Assert.False(oAppObject.RunningRemoteVendorFunction);
                oVendor.QuoteClosed -= oListener.Closed;

                oAppObject.NetworkIsAvailable = false;
                Assert.False(oVendor.RunFunction("<QuoteInputData Action=\"GetQuoteByID\" QuoteID=\"" + Guid.NewGuid() + "\" />", out sOutput));
                Assert.Contains("cannot be downloaded without a network connection", oVendor.RemoteErrorMessages);

                Assert.True(oVendor.ShutDown());
                Application.DoEvents();
                Assert.False(oForm.Visible);
            }
        }
    }

    /// <summary>The vendor's side of the quote-closed event: what the client handed back.</summary>
    public class QuoteClosedListener : MarshalByRefObject
    {
        public string OutputData;

        public void Closed(string OutputData)
        {
            this.OutputData = OutputData;
        }
    }

    /// <summary>
    /// The programming points the configuration names: they keep who was signed in at launch and
    /// the quote a suggestion's action ran on; their custom UI is GarvaFen's.
    /// </summary>
    public class LaunchRecorder : AProgrammingPoints
    {
        public static Guid SignedInUser;
        public static string Security;
        public static Guid SuggestionQuote;
        ABootstrapper m_oCustomUI;

        public override ABootstrapper GetCustomUIFrameworkInstance()
        {
            if (m_oCustomUI == null)
            {
                m_oCustomUI = new GarvaFen.CustomBootstrapper();
                m_oCustomUI.Initialize();
            }
            return m_oCustomUI;
        }

        public override bool SuggestionTriggeredAction(SuggestionTriggeredActionParameters parameters)
        {
            SuggestionQuote = parameters.Quote.QuotationID;
            return parameters.SuggestionInformation != null;
        }

        public static Guid CreatedQuote;
        public static object QuoteOperations;

        /// <summary>A customer menu entry that saves a quote, as the delayed release does, once the client hands on its quote operations.</summary>
        public override List<CustomerCPMenuOption> GetCustomMenuOptions(GetCustomerCPMenuOptionsParameters parameters)
        {
            EventHandler oClick = (sender, e) =>
            {
                clsQuotation oQuote = new clsQuotation { QuotationID = Guid.NewGuid(), ProjectName = "Delayed release", Status = QuoteStatus.Open };
                parameters.AppObject.LocalDataAccess.AddSmartQuote(oQuote, parameters.AppObject.User.UserID, false, LocalQuoteDirtyBit.ZALDETIASync);
                CreatedQuote = oQuote.QuotationID;
            };
            return new List<CustomerCPMenuOption> { new CustomerCPMenuOption { Name = "Delayed Release", ClickEvent = oClick } };
        }

        public override bool BeforeCustomMenuOptionClickEvent(BeforeCustomMenuOptionClickEventInfo parameters)
        {
            QuoteOperations = parameters.SimpleQuoteOperations;
            return parameters.CurrentQuotes.Count == 0;
        }

        public override void AfterCustomMenuOptionClickEvent(AfterCustomMenuOptionClickEventInfo parameters)
        {
            parameters.IDsOfQuotesCreated.Add(CreatedQuote);
        }

        /// <summary>A quote named Refused is not copied, nor an alternate made of it.</summary>
        public override bool BeforeQuoteCopy(clsQuotation quote, clsApplicationObject appObject)
        {
            return quote.QuotationName != "Refused";
        }

        /// <summary>Before a copy's lines are updated its route code is reset, and the header is asked to be rebuilt (as GarvaFen's reset does).</summary>
        public override bool BeforeQuoteUpdatePK(BeforeAndAfterQuoteUpdatePKInfo param)
        {
            param.Quote.QuoteHeader.QuoteHeaderXML = param.Quote.QuoteHeader.QuoteHeaderXML?.Replace("Value=\"R7\"", "Value=\"\"");
            param.UpdateQuoteHeader = true;
            return true;
        }

        public override BeforeCreateAlternateResults BeforeCreateAlternate(BeforeCreateAlternateParameters parameters)
        {
            return new BeforeCreateAlternateResults { IsSuccess = parameters.Quote.QuotationName != "Refused" };
        }

        /// <summary>A quote named Refused is not opened; an opened one gets its name shown again.</summary>
        public override bool BeforeQuoteOpen(clsQuotation oQuote, clsApplicationObject oAppObject)
        {
            return oQuote.QuotationName != "Refused";
        }

        public override bool AfterQuoteOpen(clsQuotation oQuote, clsApplicationObject oAppObject)
        {
            oQuote.QuotationName += " (opened)";
            RefreshQuote = true;
            return true;
        }

        public static Guid ClosedQuote;

        public override void BeforeCloseQuote(BeforeCloseQuoteInfo closeQuoteInfo)
        {
            ClosedQuote = closeQuoteInfo.Quote.QuotationID;
        }

        /// <summary>The new-quote and save hooks in the order they ran; a quote named Unsaved is refused its save.</summary>
        public static List<string> SaveHooks = new List<string>();

        public override bool AfterNewQuote(NewQuoteInfo newQuoteInfo)
        {
            SaveHooks.Add("AfterNewQuote");
            return true;
        }

        public override bool BeforeQuoteSave(BeforeQuoteSaveParameter param)
        {
            SaveHooks.Add("BeforeQuoteSave");
            return param.Quote.QuotationName != "Unsaved";
        }

        public override bool BeforeQuoteSaveEvent(SaveQuoteInfo Param)
        {
            SaveHooks.Add("BeforeQuoteSaveEvent");
            return true;
        }

        public override bool AfterQuoteSave(clsQuotation oQuote, clsApplicationObject oAppObject)
        {
            SaveHooks.Add("AfterQuoteSave");
            return true;
        }

        /// <summary>The quote of the last service order saved; one named Unsaved is refused.</summary>
        public static Guid ServiceOrderParent;

        public override bool BeforeServiceOrderSave(CreateServiceOrderInfo Param)
        {
            ServiceOrderParent = Param.ParentQuote.QuotationID;
            return Param.ChildQuote.QuotationName != "Unsaved";
        }

        public override void BeforeLaunchBraberen(BeforeLaunchBraberenInfo launchInfo)
        {
            SignedInUser = launchInfo.AppObject.User.UserID;
            Security = launchInfo.AppObject.User.SecurityXML;
            SettingsFound = File.Exists("BraberenIP.config");
        }
        public static bool SettingsFound;
    }
}
