using System.Windows.Forms;

namespace ZALDETIA.SchedulerNET
{
    public partial class FormChangeRunStatus : Form
    {
        public FormChangeRunStatus()
        {
            InitializeComponent();

            // Set up the delegates for the Button and F1--for Context--Help for this particular field and for the rest of the window
            hpHelpProvider = new HelpProvider();
            this.HelpButton = true;
            // Set up the delegates for the Button--for Context--Help for this particular field and for the rest of the window
            hpHelpProvider.HelpNamespace = HELP_FILE_NAME;

            hpHelpProvider.SetHelpKeyword(this, HELP_FILE_TOPIC);
            hpHelpProvider.SetHelpNavigator(this, HelpNavigator.Topic);
            hpHelpProvider.SetShowHelp(this, true);
            // Must follow InitializeComponent, which creates comboBoxStatus. The Status setter
            // only finds a match once these items exist.
            Initialize();
        }

        
    }
}
