using System;
using System.Collections.Generic;
using System.Drawing;
using System.Xml;
using TormeVex;

namespace ZALDETIA.ApplicationConfiguration
{
    /// <summary>
    /// Object that defines configuration options for the Resource Scheduling
    /// module
    /// </summary>
    public class ResourceSchedulingConfiguration
    {
        public ResourceSchedulingConfiguration()
        {
            this.BrabeRenConnectionString = "";
            // The command timeout defaults to 540; the shown code does not state its unit.
            this.CommandTimeout = 540;
            this.AlternateRowColor = Color.FromArgb(225, 255, 255);
            this.ShowInstallLines = false;
            this.ShowTouchTimes = false;
            this.AllowExternalUsers = false;
            this.ShowInstallationCharges = false;
            this.ShowPurchasedPartsColumn = false;
            this.ConfirmationProcess = false;
            this.ShowProductCodes = false;
            this.ReturnsAvailable = false;
            this.RetentionEnabled = false;
            this.UpdateShipDatesOnAppointmentConfirm = false;
            this.UseWorkCalendar = false;
            this.CheckForCompletedAppointmentsDuringCreation = false;
            this.AppointmentLengthIgnoresCompletedTouchTimes = false;
        }

        /// <summary>
        /// The copying constructors run the default constructor first, so any property that
        /// CopyFrom does not assign keeps the default set there.
        /// </summary>
        public ResourceSchedulingConfiguration(string brabeRenConnectionString)
            : this()
        {
            this.BrabeRenConnectionString = brabeRenConnectionString;
        }

        public ResourceSchedulingConfiguration(ResourceSchedulingConfiguration copyFrom, string brabeRenConnectionString)
            : this()
        {
            this.CopyFrom(copyFrom);
            this.BrabeRenConnectionString = brabeRenConnectionString;
        }

        /// <summary>
        /// Constructor used to combine ResSched configuration points
        /// </summary>
        public ResourceSchedulingConfiguration(clsApplicationConfiguration appConfig, bool isCalnoVio, string brabeRenConnectionString,
            int commandTimeOut, Color alternateRowColor, bool confirmationProcess, bool showInstallLines, bool showTouchTimes, bool showPurchasedPartsColumn,
            bool showInstallLineFields, bool allowExternalUsers)
            : this()
        {
            // copy from the config point configuration
            CopyFrom(appConfig.ResourceSchedulingConfiguration);
            // save off info passed in from configure pt specifically
            BrabeRenConnectionString = brabeRenConnectionString;
            CommandTimeout = commandTimeOut;
            AlternateRowColor = alternateRowColor;
            ConfirmationProcess = confirmationProcess;
            ShowInstallLines = showInstallLines;
            ShowTouchTimes = showTouchTimes;
            ShowPurchasedPartsColumn = showPurchasedPartsColumn;
            ShowInstallLineFields = showInstallLineFields;
            // AllowExternalUsers is only taken from the argument for non-master points; a master
            // point keeps the value copied from appConfig.
            if (!isCalnoVio)
            {
                AllowExternalUsers = allowExternalUsers;
            }
            // save off and override info from shared config file
            CopyFromAppConfig(appConfig, isCalnoVio);
        }

        internal void CopyFromAppConfig(clsApplicationConfiguration AppConfig, bool IsCalnoVio)
        {
            ShowInstallationCharges = AppConfig.UseLineLevelInstallation;
            ReturnsAvailable = AppConfig.ResourceSchedulingReturnsAvailable;
            ResourceSchedulingDescriptionToolTipLength = AppConfig.ResourceSchedulingDescriptionToolTipLength;
            // override RetentionEnabled here from the shared config file in either configure point
            // and the configuration point to see if it is on.
            RetentionEnabled = AppConfig.EnableRetentionAndHeldItems && (!IsCalnoVio || AppConfig.DealerSystem);
            ShowProductCodes = AppConfig.ServiceShowProductCode;

            // should pull both the active from the touch time config passed down from configure point if showing touch times
            // provides ability to override defaults for each inside configuration
            if (ShowTouchTimes && AppConfig.TouchTimeConfiguration != null)
            {
                TouchTimeConfig = AppConfig.TouchTimeConfiguration;
            }
            UpdateShipDatesOnAppointmentConfirm = AppConfig.UpdateShipDatesOnAppointmentConfirm;
            UseWorkCalendar = AppConfig.UseWorkCalendar;

            // save off wfq config flag
            EnableWFQ = AppConfig.EnableWFQ;

            // we just always use the master point note version since we don't have a limit tied to any 
            // registered points
            QuoteNoteConfigs = AppConfig.QuoteNoteConfigs;
        }

        /// <summary>
        /// Would be nice to avoid this, At this time, there is no better way to have a read only view
        /// of a public variable while keeping all their setter logic seperate.
        /// </summary>
        private void CopyFrom(ResourceSchedulingConfiguration copyFrom)
        {
            // RetentionEnabled,ReturnsAvaliable and ShowInstallationCharges are overriden 
            // in the CopyFromAppConfig method to get the value from the shared config file.

            this.AllowExternalUsers = copyFrom.AllowExternalUsers;
            this.AlternateRowColor = copyFrom.AlternateRowColor;
            this.AppointmentLengthIgnoresCompletedTouchTimes = copyFrom.AppointmentLengthIgnoresCompletedTouchTimes;
            this.BrabeRenConnectionString = copyFrom.BrabeRenConnectionString;
            this.CheckForCompletedAppointmentsDuringCreation = copyFrom.CheckForCompletedAppointmentsDuringCreation;
            this.CommandTimeout = copyFrom.CommandTimeout;
            this.ConfirmationProcess = copyFrom.ConfirmationProcess;
            this.EnableWFQ = copyFrom.EnableWFQ;
            this.LineNoteFieldsForAppointments = copyFrom.LineNoteFieldsForAppointments;
            this.MaxToolTipDescriptionLines = copyFrom.MaxToolTipDescriptionLines;
            this.QuoteNoteConfigs = copyFrom.QuoteNoteConfigs;
            this.QuoteNoteFieldsForAppointments = copyFrom.QuoteNoteFieldsForAppointments;
            this.ResourceSchedulingDescriptionToolTipLength = copyFrom.ResourceSchedulingDescriptionToolTipLength;
            this.RetentionEnabled = copyFrom.RetentionEnabled;
            this.ReturnsAvailable = copyFrom.ReturnsAvailable;
            this.ShowInstallationCharges = copyFrom.ShowInstallationCharges;
            this.ShowInstallLineFields = copyFrom.ShowInstallLineFields;
            this.ShowInstallLines = copyFrom.ShowInstallLines;
            this.ShowProductCodes = copyFrom.ShowProductCodes;
            this.ShowPurchasedPartsColumn = copyFrom.ShowPurchasedPartsColumn;
            this.ShowTouchTimes = copyFrom.ShowTouchTimes;
            this.TouchTimeConfig = copyFrom.TouchTimeConfig;
            this.UpdateShipDatesOnAppointmentConfirm = copyFrom.UpdateShipDatesOnAppointmentConfirm;
            this.UseWorkCalendar = copyFrom.UseWorkCalendar;
            this.ViewSetupSettings = copyFrom.ViewSetupSettings;
        }

        #region Properties
        /// <summary>
        /// Returns whether the confirmation process is enabled
        /// </summary>
        public bool ConfirmationProcess
        {
            get;
            private set;
        }
        public bool ShowPurchasedPartsColumn
        {
            get;
            private set;
        }
        public bool ShowInstallationCharges
        {
            get;
            private set;
        }
        public bool AllowExternalUsers
        {
            get;
            private set;
        }
        public bool ShowTouchTimes
        {
            get;
            private set;
        }
        public bool ShowInstallLines
        {
            get;
            private set;
        }
        public bool ReturnsAvailable
        {
            get;
            private set;
        }
        public Color AlternateRowColor
        {
            get;
            private set;
        }
        public string BrabeRenConnectionString
        {
            get;
            private set;
        }
        public int CommandTimeout
        {
            get;
            private set;
        }
        public bool ShowProductCodes
        {
            get;
            private set;
        }
        /// <summary>
        /// Touch Time configuration to apply when creating/
        /// managing service appointments
        /// </summary>
        public TouchTimeConfiguration TouchTimeConfig
        {
            get;
            private set;
        }
        public bool ShowInstallLineFields
        {
            get;
            private set;
        }
        public bool RetentionEnabled
        {
            get;
            private set;
        }
        public int ResourceSchedulingDescriptionToolTipLength
        {
            get;
            private set;
        }
        public int? MaxToolTipDescriptionLines
        {
            get;
            private set;
        }
        public bool UpdateShipDatesOnAppointmentConfirm
        {
            get;
            private set;
        }
        public bool UseWorkCalendar
        {
            get;
            private set;
        }
        public bool EnableWFQ
        {
            get;
            private set;
        }
        /// <summary>
        /// Returns the collection of defined pilot defaults for resource scheduling
        /// search views
        /// </summary>
        public IReadOnlyList<ResourceSchedulingViewSetup> ViewSetupSettings
        {
            get;
            private set;
        }
        /// <summary>
        /// Returns the fields from quote/project notes to use on
        /// resource scheduling appointments at the quote level
        /// </summary>
        public ResourceSchedulingAppointmentNoteFields QuoteNoteFieldsForAppointments
        {
            get;
            private set;
        }
        /// <summary>
        /// Returns the fields from quote/project notes to use on
        /// resource scheduling appointments at the line level
        /// </summary>
        public ResourceSchedulingAppointmentNoteFields LineNoteFieldsForAppointments
        {
            get;
            private set;
        }
        /// <summary>
        /// Defines the resource scheduling quote note configurations.
        /// It is read in the master point, as all note names, max lengths,
        /// etc. must be consistent across all points integrated with
        /// the shared config point. External users are intentionally
        /// not a part of this to ensure that those settings are
        /// overridden on the external user's initial load.
        /// </summary>
        public IReadOnlyList<QuoteNoteConfiguration> QuoteNoteConfigs
        {
            get;
            private set;
        }
        /// <summary>
        /// Returns whether to check for any other completed appointments
        /// during creation of a new service appointment
        /// </summary>
        public bool CheckForCompletedAppointmentsDuringCreation
        {
            get;
            private set;
        }
        /// <summary>
        /// Returns whether to calculate the length of the appointment excluding
        /// completed touch times and touch times that do not require resources
        /// </summary>
        public bool AppointmentLengthIgnoresCompletedTouchTimes
        {
            get;
            private set;
        }
        #endregion

        #region Loaders
        internal void LoadConfiguration(XmlNode ConfigurationNode)
        {
            // Null or mismatched nodes leave every property untouched; the element name check
            // ignores case.
            if (ConfigurationNode == null) return;
            if (ConfigurationNode.Name.ToLower() != "resourceschedulingconfiguration") return;
            foreach (XmlNode objNode in ConfigurationNode.ChildNodes)
            {
                switch (objNode.Name.ToLower())
                {
                    case "maxtooltipdescriptionlines":
                        int iValue;
                        // A value that fails to parse is ignored and the previous value is kept.
                        // The same applies to every TryParse case below.
                        if (int.TryParse(objNode.InnerText, out iValue))
                        {
                            this.MaxToolTipDescriptionLines = iValue;
                        }
                        break;
                    case "descriptiontooltiplength":
                        if (int.TryParse(objNode.InnerText, out iValue))
                        {
                            this.ResourceSchedulingDescriptionToolTipLength = iValue;
                        }
                        break;
                    case "returnsavailable":
                        bool bValue;
                        if (bool.TryParse(objNode.InnerText, out bValue))
                        {
                            this.ReturnsAvailable = bValue;
                        }
                        break;
                    case "showpurchasedpartscolumn":
                        if (bool.TryParse(objNode.InnerText, out bValue))
                        {
                            this.ShowPurchasedPartsColumn = bValue;
                        }
                        break;
                    case "views":
                        // A Views node replaces any previous list entirely rather than merging
                        // with it.
                        this.ViewSetupSettings = new ResourceSchedulingViewSetupList(objNode);
                        break;
                    case "quotenotefieldsforappointments":
                        // Enum.Parse is case-sensitive here and throws on unknown or empty text,
                        // which aborts the rest of the load.
                        this.QuoteNoteFieldsForAppointments = (ResourceSchedulingAppointmentNoteFields)Enum.Parse(
                            typeof(ResourceSchedulingAppointmentNoteFields), objNode.InnerText);
                        break;
                    case "linenotefieldsforappointments":
                        this.LineNoteFieldsForAppointments = (ResourceSchedulingAppointmentNoteFields)Enum.Parse(
                            typeof(ResourceSchedulingAppointmentNoteFields), objNode.InnerText);
                        break;
                    case "checkforcompletedappointmentsduringcreation":
                        if (bool.TryParse(objNode.InnerText, out bValue))
                        {
                            this.CheckForCompletedAppointmentsDuringCreation = bValue;
                        }
                        break;
                    case "appointmentlengthignorescompletedtouchtimes":
                        if (bool.TryParse(objNode.InnerText, out bValue))
                        {
                            this.AppointmentLengthIgnoresCompletedTouchTimes = bValue;
                        }
                        break;
                }
            }
        }
        #endregion
    }
}
