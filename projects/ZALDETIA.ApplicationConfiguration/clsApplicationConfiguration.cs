using System;
using System.IO;
using System.Xml;
using TormeVex;
using TormeVex.Security;

namespace ZALDETIA.ApplicationConfiguration
{
    /// <summary>
    /// The application's settings (the app object's AppConfig), read from the configuration files
    /// beside this assembly: Braberen.config.enc, encrypted with TormeVex.Security's Encryption,
    /// then the plain BraberenIP.config, whose values (the server addresses of this install)
    /// override it. Every attribute of an element is a setting by its name; the sections
    /// TouchTimeConfiguration, ResourceSchedulingConfiguration and QuoteNotes (one element a note,
    /// named Note1 to Note6) are read by their own classes. A setting that no file gives keeps its
    /// default: the one other parts give the same setting (ParadigmPlusAppConfig's comment texts and minimum PK version,
    /// HistoryXMLCreation's "Installation"), else empty, false or 0. Only the members the built files call are here.
    /// </summary>
    public partial class clsApplicationConfiguration : LocalDataAccessConfiguration
    {
        public const string ConfigFileName = "Braberen.config.enc";
        public const string IPConfigFileName = "BraberenIP.config";

        public clsApplicationConfiguration()
        {
            ApplicationName = string.Empty;
            RemoteServer1 = string.Empty;
            SecureService = string.Empty;
            QuoteService = string.Empty;
            AutoloaderService = string.Empty;
            WebAuthenticationKey = string.Empty;
            ResourceSchedulingConfiguration = new ResourceSchedulingConfiguration();
            QuoteNoteConfigs = new QuoteNoteConfigList(6);

            LoadFolder(AssemblyFolder);
        }

        /// <summary>
        /// The configuration read as the parameterless constructor reads it, then from the same files
        /// in ConfigFolder when one is given (null: only the files beside this assembly).
        /// </summary>
        public clsApplicationConfiguration(string ConfigFolder) : this()
        {
            if (ConfigFolder != null)
            {
                LoadFolder(ConfigFolder);
            }
        }

        /// <summary>The folder of this assembly, where the client's configuration files are.</summary>
        private static readonly string AssemblyFolder = Path.GetDirectoryName(typeof(clsApplicationConfiguration).Assembly.Location);

        /// <summary>Reads the folder's encrypted configuration, then its plain IP configuration over it.</summary>
        private void LoadFolder(string sFolder)
        {
            string sFile = Path.Combine(sFolder, ConfigFileName);
            if (File.Exists(sFile))
            {
                LoadXml(new Encryption().Decrypt(sFile));
            }
            sFile = Path.Combine(sFolder, IPConfigFileName);
            if (File.Exists(sFile))
            {
                LoadXml(File.ReadAllText(sFile));
            }
        }

        #region Properties
        /// <summary>Whether purchase orders are kept with the unit configurations.</summary>
        public bool EnablePOFunctionality { get; private set; }
        public SpecialOrderBeforePricingSetDisplayTBD SpecialOrderBeforePricingSetDisplayTBD { get; private set; }
        public string ApplicationName { get; private set; }
        /// <summary>The file name of the application's icon, beside this assembly (setting ApplicationIcon).</summary>
        public string ApplicationIcon { get; private set; }

        /// <summary>The icon the application's windows show: the ApplicationIcon file, or null when none is set or found.</summary>
        public System.Drawing.Icon ApplicationIconActual
        {
            get
            {
                if (m_oApplicationIconActual == null && !string.IsNullOrEmpty(ApplicationIcon))
                {
                    string sFile = Path.Combine(AssemblyFolder, ApplicationIcon);
                    if (File.Exists(sFile))
                    {
                        m_oApplicationIconActual = new System.Drawing.Icon(sFile);
                    }
                }
                return m_oApplicationIconActual;
            }
        }
        private System.Drawing.Icon m_oApplicationIconActual;
        public string RemoteServer1 { get; private set; }
        public string SecureService { get; private set; }
        public string QuoteService { get; private set; }
        public string AutoloaderService { get; private set; }
        public string WebAuthenticationKey { get; private set; }
        /// <summary>The connection string of the server database, which the custom data access opens itself.</summary>
        public string SQLServerConnectionString { get; private set; }
        public bool DisableConnectivityTestPrompt { get; private set; }
        public bool AllowDataCaching { get; private set; }

        public string ReportOptionsTitle { get; private set; }

        public bool SaveSelectedReportSettings { get; private set; }
        public bool DealerSystem { get; private set; }
        public bool UseLineLevelInstallation { get; private set; }
        public bool EnableRetentionAndHeldItems { get; private set; }
        public bool ServiceShowProductCode { get; private set; }
        public bool ResourceSchedulingReturnsAvailable { get; private set; }
        public int ResourceSchedulingDescriptionToolTipLength { get; private set; }
        public bool UpdateShipDatesOnAppointmentConfirm { get; private set; }
        public bool UseWorkCalendar { get; private set; }
        public bool EnableWFQ { get; private set; }
        /// <summary>Whether a stock unit update keeps and reports the configurator's warnings.</summary>
        public bool DisplayWarningsOnPKUpdate { get; private set; }
        /// <summary>Whether unbooked lines are filtered by product group dates.</summary>
        public bool UseProductGroupDates { get; private set; }
        /// <summary>The client's custom configuration, the CustomXML element (LorriTro reads it).</summary>
        public XmlElement CustomXML { get; private set; }
        /// <summary>How many days from today a ship date may be chosen.</summary>
        public int ShipDateRestrictionMaxShipDateFromTodayDays { get; private set; }
        /// <summary>
        /// The user's own folder in a terminal session, as PKToolsConfig and PartsAppConfig read the setting: the
        /// user's subfolder (USERNAME) of the configured folder, without a trailing backslash; the user's profile
        /// (USERPROFILE) when no file sets it.
        /// </summary>
        public string TerminalServerDatabaseDirectory { get; private set; } = Environment.GetEnvironmentVariable("USERPROFILE");
        public bool UseSharedAppFolderForTerminalServices { get; private set; }
        public SharedDatabasesForTerminalServices SharedDatabasesForTerminalServices { get; private set; }
        public int TerminalServicesSharedPKDatabaseMinimumPKVersion { get; private set; } = -1;
        /// <summary>The user's local database file, as configured (relative paths from the working folder).</summary>
        public string LocalUserDatabase { get; private set; }
        /// <summary>Whether the hash codes of the configurator's global changes and preferences are logged.</summary>
        public bool EnableConfiguratorPreferencesHashcodeLogging { get; private set; }
        /// <summary>How many windows, grille applications, grille patterns and PK library classes a limited PK cache keeps (0: all).</summary>
        public int PKCacheWindowLimit { get; private set; }
        public int PKCacheGrilleAppLimit { get; private set; }
        public int PKCacheGrillePatternLimit { get; private set; }
        public int PKCachePKLibraryLimit { get; private set; }

        /// <summary>
        /// The local Braberen database: Braberen.sdf, else Braberen.mdb, beside this assembly, or in
        /// TerminalServerDatabaseDirectory in a terminal session when UseSharedAppFolderForTerminalServices
        /// is set. The path is given whether the file exists or not.
        /// </summary>
        public string LocalBrabeRenDatabase
        {
            get
            {
                string sFolder = UseSharedAppFolderForTerminalServices && TormeVex.TerminalServer.TerminalServer.IsTerminalSession()
                    ? TerminalServerDatabaseDirectory : AssemblyFolder;
                string sFile = Path.Combine(sFolder, "Braberen.sdf");
                return File.Exists(sFile) ? sFile : Path.Combine(sFolder, "Braberen.mdb");
            }
        }

        /// <summary>Null unless the configuration has a TouchTimeConfiguration section.</summary>
        public TouchTimeConfiguration TouchTimeConfiguration { get; private set; }
        public ResourceSchedulingConfiguration ResourceSchedulingConfiguration { get; private set; }
        public QuoteNoteConfigList QuoteNoteConfigs { get; private set; }

        /// <summary>Whether a master line shows the customer list price above its promotional price, as a line does.</summary>
        public bool ShowCustomerListPriceOnLineItemMaster { get; private set; }
        /// <summary>Whether the line item list leaves out its pricing column.</summary>
        public bool HidePricingColumn { get; private set; }
        public bool ShowLineItemLongDescriptionAsToolTip { get; private set; }
        /// <summary>Whether a line shows the icons of its brands.</summary>
        public bool ShowBrandsIcon { get; private set; }
        /// <summary>Whether each brand icon is labelled with the publish version of its product knowledge.</summary>
        public bool ShowPublishVersion { get; private set; }
        /// <summary>Whether the line's picture is kept with it and printed.</summary>
        public bool SaveLineItemImage { get; private set; }
        /// <summary>How long a tooltip stays open; WPF's own 5000 when no file gives it.</summary>
        public int ShowToolTipCaptionInMilliSeconds { get; private set; } = 5000;
        /// <summary>Whether lines carry installation lines.</summary>
        public bool InstallationLinesEnabled { get; private set; }
        /// <summary>Whether a line's quantity may be negative.</summary>
        public bool AllowNegativeLIQuantity { get; private set; }
        /// <summary>The assembly and class of a customer's own control drawn under each line; empty for none.</summary>
        public string WPFCustomLineItemControlAssembly { get; private set; } = string.Empty;
        public string WPFCustomLineItemControlClass { get; private set; } = string.Empty;

        /// <summary>Whether a report may be exported to PDF, RTF, text or TIFF.</summary>
        public bool AllowPdfExportForReports { get; private set; }
        public bool AllowRtfExportForReports { get; private set; }
        public bool AllowTextExportForReports { get; private set; }
        public bool AllowTiffExportForReports { get; private set; }
        /// <summary>Whether reports are sent through the e-mail queue, from the report viewer's Email item.</summary>
        public bool UseEmailQueueForReports { get; private set; }
        /// <summary>How many milliseconds a report may run (ReportHelper's time-out, as the scheduler's 30000); 0 for no limit.</summary>
        public int ActiveReportsTimeout { get; private set; }
        /// <summary>Whether the report viewer shows the buttons that e-mail the report and print the special order contract.</summary>
        public bool DisplaySpecialReportButtons { get; private set; }
        /// <summary>Whether a manufacturer's users are offered every report (TalsaVel's PDF export hands it to the local store's report list).</summary>
        public bool ManufacturerSeeAllReports { get; private set; }
        /// <summary>What the system calls a retail quote, and a contact.</summary>
        public string SystemNameRetailQuoteSingularCaps { get; private set; } = string.Empty;
        public string SystemNameContactSingular { get; private set; } = string.Empty;
        /// <summary>Whether a user who is not the manufacturer's keeps quotes only locally.</summary>
        public bool ExternalUserAlwaysSaveQuotesLocalOnly { get; private set; }
        /// <summary>The report viewer's external application: its button's caption, its path and its two parameters.</summary>
        public string ReportingExternalAppLaunchButtonCaption1 { get; private set; } = string.Empty;
        public string ReportingExternalAppLaunchPath1 { get; private set; } = string.Empty;
        public string ReportingExternalAppLaunch1Parameter1 { get; private set; } = string.Empty;
        public string ReportingExternalAppLaunch1Parameter2 { get; private set; } = string.Empty;
        /// <summary>The name of the customer's programming point assembly, without .dll.</summary>
        public string ProgrammingPointAssembly { get; private set; } = string.Empty;
        /// <summary>The size of a signature box when a document is signed in tablet mode.</summary>
        public int TouchQuoteSignatureWidth { get; private set; }
        public int TouchQuoteSignatureHeight { get; private set; }
        public string SystemNameStateName { get; private set; } = string.Empty;
        public string SystemNameDealerMisc { get; private set; } = string.Empty;
        public bool ShowSurTaxCharges { get; private set; }
        public bool EnableTaxExemptForDropShip { get; private set; }
        public bool ShowVendorsForClientTaxCodes { get; private set; }
        /// <summary>The locales the translation editor offers (a TranslatorCulture setting each, a name or an LCID).</summary>
        public System.Collections.Generic.List<string> TranslatorCultures { get; } = new System.Collections.Generic.List<string>();
        public string TranslatorDefaultCulture { get; private set; } = string.Empty;

        private string m_sAdditionalUnitPromotionalText;

        public bool AdditionalUnitPromotionalTextIsNullOrEmpty()
        {
            return string.IsNullOrEmpty(m_sAdditionalUnitPromotionalText);
        }

        /// <summary>
        /// The message under a scaled quantity discount: the setting AdditionalUnitPromotionalText
        /// with {0} standing for the units the discount is worth.
        /// </summary>
        public string AdditionalUnitPromotionalText(int units)
        {
            return string.Format(m_sAdditionalUnitPromotionalText, units);
        }
        #endregion

        private void LoadXml(string sXML)
        {
            XmlDocument oDocument = new XmlDocument();
            oDocument.LoadXml(sXML);
            ProcessTree(oDocument.DocumentElement);
        }

        private void ProcessTree(XmlNode node)
        {
            switch (node.Name)
            {
                case "TouchTimeConfiguration":
                    TouchTimeConfiguration = TouchTimeConfiguration ?? new TouchTimeConfiguration();
                    TouchTimeConfiguration.LoadConfiguration(node);
                    return;
                case "ResourceSchedulingConfiguration":
                    ResourceSchedulingConfiguration.LoadConfiguration(node);
                    return;
                case "QuoteNotes":
                    foreach (XmlNode oNote in node.ChildNodes)
                    {
                        NoteTypes eNoteType;
                        if (oNote.NodeType == XmlNodeType.Element && Enum.TryParse(oNote.Name, out eNoteType))
                        {
                            LoadQuoteNote(QuoteNoteConfigs.Find(oConfig => oConfig.NoteType == eNoteType), oNote);
                        }
                    }
                    return;
                case "CustomQuoteHeader":
                    baseQuoteHeaderConfiguration = new BaseQuoteHeaderConfiguration(node.OuterXml);
                    return;
                case "CustomXML":
                    CustomXML = (XmlElement)node;
                    return;
            }

            if (node.Attributes != null)
            {
                foreach (XmlAttribute oAttribute in node.Attributes)
                {
                    ProcessStandardConfigurationSetting(oAttribute.Name, oAttribute.Value);
                }
            }
            foreach (XmlNode oChild in node.ChildNodes)
            {
                ProcessTree(oChild);
            }
        }

        private static void LoadQuoteNote(QuoteNoteConfiguration oConfig, XmlNode node)
        {
            foreach (XmlAttribute oAttribute in node.Attributes)
            {
                switch (oAttribute.Name)
                {
                    case "Name": oConfig.Name = oAttribute.Value; break;
                    case "Visibility": oConfig.Visibility = (QuoteNoteVisibility)Enum.Parse(typeof(QuoteNoteVisibility), oAttribute.Value); break;
                    case "EditSecurityName": oConfig.EditSecurityName = oAttribute.Value; break;
                    case "MaxCharactersForGeneralNotes": oConfig.MaxCharactersForGeneralNotes = int.Parse(oAttribute.Value); break;
                    case "MaxCharactersForLineItemNotes": oConfig.MaxCharactersForLineItemNotes = int.Parse(oAttribute.Value); break;
                    case "VisibleInTouchQuote": oConfig.VisibleInTouchQuote = bool.Parse(oAttribute.Value); break;
                }
            }
        }

        /// <summary>
        /// Matching is exact; unknown names are ignored. A flag whose text is not True or False
        /// reads as false; a number that does not parse leaves its setting as it was.
        /// </summary>
        private void ProcessStandardConfigurationSetting(string Name, string sValue)
        {
            bool bValue;
            bool.TryParse(sValue, out bValue);
            int iValue;
            bool bIsInt = int.TryParse(sValue, out iValue);
            switch (Name)
            {
                case "ApplicationName": ApplicationName = sValue; break;
                case "ApplicationIcon": ApplicationIcon = sValue; break;
                case "RemoteServer1": RemoteServer1 = sValue; break;
                case "SecureService": SecureService = sValue; break;
                case "QuoteService": QuoteService = sValue; break;
                case "AutoloaderService": AutoloaderService = sValue; break;
                case "WebAuthenticationKey": WebAuthenticationKey = sValue; break;
                // The other configurations' readers (PKToolsConfig, PartsAppConfig, ParadigmPlusAppConfig, ApplicationConfiguration) spell it so, the first three with the misspelling.
                case "SQLServerConnectionString":
                case "SqlServerConnectionString":
                case "SqlSeverConnectionString":
                    SQLServerConnectionString = sValue; break;
                case "DisableConnectivityTestPrompt": DisableConnectivityTestPrompt = bValue; break;
                case "AllowDataCaching": AllowDataCaching = bValue; break;
                case "ReportOptionsTitle": ReportOptionsTitle = sValue; break;
                case "SaveSelectedReportSettings": SaveSelectedReportSettings = bValue; break;
                case "DealerSystem": DealerSystem = bValue; break;
                case "UseLineLevelInstallation": UseLineLevelInstallation = bValue; break;
                case "EnablePOFunctionality": EnablePOFunctionality = bValue; break;
                case "SpecialOrderBeforePricingSetDisplayTBD":
                    SpecialOrderBeforePricingSetDisplayTBD eTBD;
                    if (Enum.TryParse(sValue, out eTBD))
                    {
                        SpecialOrderBeforePricingSetDisplayTBD = eTBD;
                    }
                    break;
                case "EnableRetentionAndHeldItems": EnableRetentionAndHeldItems = bValue; break;
                case "ServiceShowProductCode": ServiceShowProductCode = bValue; break;
                case "ResourceSchedulingReturnsAvailable": ResourceSchedulingReturnsAvailable = bValue; break;
                case "ResourceSchedulingDescriptionToolTipLength": if (bIsInt) ResourceSchedulingDescriptionToolTipLength = iValue; break;
                case "UpdateShipDatesOnAppointmentConfirm": UpdateShipDatesOnAppointmentConfirm = bValue; break;
                case "UseWorkCalendar": UseWorkCalendar = bValue; break;
                case "EnableWFQ": EnableWFQ = bValue; break;
                case "DisplayWarningsOnPKUpdate": DisplayWarningsOnPKUpdate = bValue; break;
                case "UseProductGroupDates": UseProductGroupDates = bValue; break;
                case "ShipDateRestrictionMaxShipDateFromTodayDays": if (bIsInt) ShipDateRestrictionMaxShipDateFromTodayDays = iValue; break;
                case "TerminalServerDatabaseDirectory":
                    if (sValue.Length > 0)
                    {
                        string sUserName = Environment.GetEnvironmentVariable("USERNAME");
                        TerminalServerDatabaseDirectory = string.IsNullOrEmpty(sUserName) ? sValue : Path.Combine(sValue, sUserName);
                        if (TerminalServerDatabaseDirectory.EndsWith("\\"))
                            TerminalServerDatabaseDirectory = TerminalServerDatabaseDirectory.Substring(0, TerminalServerDatabaseDirectory.Length - 1);
                    }
                    break;
                case "UseSharedAppFolderForTerminalServices": UseSharedAppFolderForTerminalServices = bValue; break;
                // The client's background threads (WeltaRia.ThreadManager).
                case "PreLoadConfiguratorData": PreLoadConfiguratorData = bValue; break;
                case "PKCacheEnabled": PKCacheEnabled = bValue; break;
                case "AutoUploadQuotes": AutoUploadQuotes = bValue; break;
                case "DeleteExternalQuotesOnThread": DeleteExternalQuotesOnThread = bValue; break;
                case "ForceTerminalServicesShutdown": ForceTerminalServicesShutdown = bValue; break;
                case "SynchronizeExternalUserDownloadedQuotesIntervalMinutes": if (bIsInt) SynchronizeExternalUserDownloadedQuotesIntervalMinutes = iValue; break;
                case "UploadQuoteThreadTime": if (bIsInt) UploadQuoteThreadTime = iValue; break;
                case "SharedDatabasesForTerminalServices":
                    SharedDatabasesForTerminalServices eShared;
                    if (Enum.TryParse(sValue, out eShared))
                    {
                        SharedDatabasesForTerminalServices = eShared;
                    }
                    break;
                case "TerminalServicesSharedPKDatabaseMinimumPKVersion": if (bIsInt) TerminalServicesSharedPKDatabaseMinimumPKVersion = iValue; break;
                case "LocalUserDatabase": LocalUserDatabase = sValue; break;
                case "EnableConfiguratorPreferencesHashcodeLogging": EnableConfiguratorPreferencesHashcodeLogging = bValue; break;
                case "PKCacheWindowLimit": if (bIsInt) PKCacheWindowLimit = iValue; break;
                case "PKCacheGrilleAppLimit": if (bIsInt) PKCacheGrilleAppLimit = iValue; break;
                case "PKCacheGrillePatternLimit": if (bIsInt) PKCacheGrillePatternLimit = iValue; break;
                case "PKCachePKLibraryLimit": if (bIsInt) PKCachePKLibraryLimit = iValue; break;
                case "ProjectLevelDataForOpportunities": ProjectLevelDataForOpportunities = bValue; break;
                case "ShowPromotionalCustomerPricing": ShowPromotionalCustomerPricing = bValue; break;
                case "ShowCustomerListPriceOnLineItemMaster": ShowCustomerListPriceOnLineItemMaster = bValue; break;
                case "HidePricingColumn": HidePricingColumn = bValue; break;
                case "ShowLineItemLongDescriptionAsToolTip": ShowLineItemLongDescriptionAsToolTip = bValue; break;
                case "ShowBrandsIcon": ShowBrandsIcon = bValue; break;
                case "ShowPublishVersion": ShowPublishVersion = bValue; break;
                case "SaveLineItemImage": SaveLineItemImage = bValue; break;
                case "ShowToolTipCaptionInMilliSeconds": if (bIsInt) ShowToolTipCaptionInMilliSeconds = iValue; break;
                case "InstallationLinesEnabled": InstallationLinesEnabled = bValue; break;
                case "AllowNegativeLIQuantity": AllowNegativeLIQuantity = bValue; break;
                case "WPFCustomLineItemControlAssembly": WPFCustomLineItemControlAssembly = sValue; break;
                case "WPFCustomLineItemControlClass": WPFCustomLineItemControlClass = sValue; break;
                case "AdditionalUnitPromotionalText": m_sAdditionalUnitPromotionalText = sValue; break;
                case "AllowPdfExportForReports": AllowPdfExportForReports = bValue; break;
                case "AllowRtfExportForReports": AllowRtfExportForReports = bValue; break;
                case "AllowTextExportForReports": AllowTextExportForReports = bValue; break;
                case "AllowTiffExportForReports": AllowTiffExportForReports = bValue; break;
                case "UseEmailQueueForReports": UseEmailQueueForReports = bValue; break;
                case "ActiveReportsTimeout": if (bIsInt) ActiveReportsTimeout = iValue; break;
                case "DisplaySpecialReportButtons": DisplaySpecialReportButtons = bValue; break;
                case "ManufacturerSeeAllReports": ManufacturerSeeAllReports = bValue; break;
                case "SystemNameRetailQuoteSingularCaps": SystemNameRetailQuoteSingularCaps = sValue; break;
                case "SystemNameContactSingular": SystemNameContactSingular = sValue; break;
                case "ExternalUserAlwaysSaveQuotesLocalOnly": ExternalUserAlwaysSaveQuotesLocalOnly = bValue; break;
                case "ReportingExternalAppLaunchButtonCaption1": ReportingExternalAppLaunchButtonCaption1 = sValue; break;
                case "ReportingExternalAppLaunchPath1": ReportingExternalAppLaunchPath1 = sValue; break;
                case "ReportingExternalAppLaunch1Parameter1": ReportingExternalAppLaunch1Parameter1 = sValue; break;
                case "ReportingExternalAppLaunch1Parameter2": ReportingExternalAppLaunch1Parameter2 = sValue; break;
                case "ProgrammingPointAssembly": ProgrammingPointAssembly = sValue; break;
                case "TouchQuoteSignatureWidth": if (bIsInt) TouchQuoteSignatureWidth = iValue; break;
                case "TouchQuoteSignatureHeight": if (bIsInt) TouchQuoteSignatureHeight = iValue; break;
                case "SystemNameStateName": SystemNameStateName = sValue; break;
                case "SystemNameDealerMisc": SystemNameDealerMisc = sValue; break;
                case "ShowSurTaxCharges": ShowSurTaxCharges = bValue; break;
                case "EnableTaxExemptForDropShip": EnableTaxExemptForDropShip = bValue; break;
                case "ShowVendorsForClientTaxCodes": ShowVendorsForClientTaxCodes = bValue; break;
                case "TranslatorCulture": TranslatorCultures.Add(sValue.Trim()); break;
                case "TranslatorDefaultCulture": TranslatorDefaultCulture = sValue.Trim(); break;
                default: ProcessClientSetting(Name, sValue, bValue); break;
            }
        }
    }
}
