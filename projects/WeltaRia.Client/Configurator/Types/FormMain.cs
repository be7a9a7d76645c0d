using System.Drawing;
using TormeVex;
using TormeVex.PerformanceData;
using TormeVex.Quotation;
using WeltaRia.BusinessLogic;
using WeltaRia.ProgrammingPoints;
using ZALDETIA.ApplicationObject;
using ZALDETIA.DEC;
using ZALDETIA.User;

namespace WeltaRia.DECGraphic
{
    /// <summary>What the graphic editing dialog edits and with what settings.</summary>
    public class DecGraphicConfiguration
    {
        public DecGraphicConfiguration(AWindowGroup windowGroup, bool addingStandard, NumericDisplayParameters numericDisplayParameters, Icon formIcon,
            bool debug, bool addingWindowsetStandard, clsUser user, SpecialOrderStatus status, int pkVersion, bool readOnly, int tokenID, bool edit,
            bool disableAddDelete, bool preLoading, clsApplicationObject applicationObject, AProgrammingPoints programmingPoints, bool noClientStockUnits,
            ConfigurationSessionPerformanceInfo performance)
        {
            WindowGroup = windowGroup;
            AddingStandard = addingStandard;
            NumericDisplayParameters = numericDisplayParameters;
            FormIcon = formIcon;
            Debug = debug;
            AddingWindowsetStandard = addingWindowsetStandard;
            User = user;
            Status = status;
            PKVersion = pkVersion;
            ReadOnly = readOnly;
            TokenID = tokenID;
            Edit = edit;
            DisableAddDelete = disableAddDelete;
            PreLoading = preLoading;
            Performance = performance;
        }

        public AWindowGroup WindowGroup { get; private set; }
        public bool AddingStandard { get; private set; }
        public NumericDisplayParameters NumericDisplayParameters { get; private set; }
        public Icon FormIcon { get; private set; }
        public bool Debug { get; private set; }
        public bool AddingWindowsetStandard { get; private set; }
        public clsUser User { get; private set; }
        public SpecialOrderStatus Status { get; private set; }
        public int PKVersion { get; private set; }
        public bool ReadOnly { get; private set; }
        public int TokenID { get; private set; }
        public bool Edit { get; private set; }
        public bool DisableAddDelete { get; private set; }
        public bool PreLoading { get; private set; }
        public ConfigurationSessionPerformanceInfo Performance { get; private set; }
    }

    /// <summary>The graphic editing dialog: the DEC over the configuration it is given.</summary>
    public class FormMain : DECForm
    {
        public FormMain(DecGraphicConfiguration configuration, ConfiguratorAppObject configAppObject, clsQuotation quote, object owner)
            : base(configuration.WindowGroup, configuration.AddingStandard, configuration.NumericDisplayParameters, configuration.FormIcon,
                configuration.Debug, configuration.AddingWindowsetStandard, configuration.User, configuration.Status, configuration.PKVersion,
                configuration.ReadOnly, configuration.TokenID, configuration.Edit, configuration.DisableAddDelete, configAppObject,
                configuration.PreLoading, configuration.Performance)
        {
        }
    }
}
