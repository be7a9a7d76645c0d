using System;
using System.Collections.Generic;
using System.Windows.Forms;
using System.Linq;
using System.Globalization;

namespace WeltaRia.PKTestHarness
{
    /// <summary>
    /// Form that allows the user to select a culture option.
    /// </summary>
    public partial class FormCultureInfoSelector : Form
    {
        HelpProvider m_helpProvider;

        private const string HELP_FILE_NAME = "BrabeRen.chm";
        private const string HELP_FILE_TOPIC = "BrabeRen/Intro_to_BrabeRen/Introduction_to_BrabeRen.htm";
        private CultureInfo m_currentCulture;
        private List<string> m_CultureOptions;
        private string m_defaultCultureOption;

        /// <summary>
        /// Constructs the culture info selector.
        /// </summary>
        /// <param name="CultureOptions">Culture options.</param>
        /// <param name="DefaultCultureOption">Suggested default culture option (may not be available).</param>
        public FormCultureInfoSelector(List<string> CultureOptions, string DefaultCultureOption)
        {
            InitializeComponent();
            m_helpProvider = new HelpProvider();
            HelpButton = true;
            m_helpProvider.HelpNamespace = HELP_FILE_NAME;
            m_helpProvider.SetHelpKeyword(this, HELP_FILE_TOPIC);
            m_helpProvider.SetHelpNavigator(this, HelpNavigator.Topic);
            m_helpProvider.SetShowHelp(this ,true);
            // The list is kept by reference and only enumerated at Load, where a null list throws.
            m_CultureOptions  = CultureOptions;
            m_defaultCultureOption = DefaultCultureOption;
        }

        /// <summary>
        /// The selected culture.
        /// </summary>
        public CultureInfo SelectedCulture
        {
            // Null before Load. After Load it stays the current culture unless OK stores the
            // chosen item.
            get { return m_currentCulture; }
        }

        private void FormCultureInfoSelector_Load(object sender, EventArgs e)
        {
            // Load cultures.
			LoadCultures();
			// Setting DialogResult during Load closes the modal dialog before it is shown. Fewer
			// than two items means only the current culture is listed, so there is nothing to
			// choose.
			if (cboLocale.Items.Count < 2)
			{
				DialogResult = DialogResult.Cancel;
			}
        }

        private void LoadCultures()
        {
            cboLocale.Items.Clear();

            // List available installed cultures.
            CultureInfo[] culturesInstalled =
                CultureInfo.GetCultures(CultureTypes.InstalledWin32Cultures);

            // Keep track of the ones we certainly want to include.
            List<CultureInfo> culturesToInclude = new List<CultureInfo>();

            // Current culture is one we definitely want.
            m_currentCulture = CultureInfo.CurrentCulture;
            // The current culture goes in first, so the list is never empty and the fallback
            // selection below always finds it.
            culturesToInclude.Add(m_currentCulture);

            foreach (string cultureString in m_CultureOptions)
            {
                CultureInfo culture;
                int lcid;
                // A purely numeric string is read as an LCID, and anything else as a culture name.
                // Strings that fail to construct are skipped.
                if (int.TryParse(cultureString, out lcid))
                {
                    // Group #1: try interpreting as LCID.
                    try
                    {
                        culture = new CultureInfo(lcid);

                        // Add the culture if it hasn't been added,
                        // and it's on the list of cultures installed
                        // on this machine.
                        if (!culturesToInclude.Contains(culture)
                            && Array.IndexOf(culturesInstalled, culture) >= 0)
                        {
                            // Both checks rely on CultureInfo equality, so an option equal to one
                            // already listed is added only once. Cultures not installed on this
                            // machine are left out.
                            culturesToInclude.Add(culture);
                        }
                    }
                    catch
                    {
                        // Not valid. Skip it.
                    }
                }
                else
                {
                    // Group #2: try interpreting as culture name.
                    try
                    {
                        culture = new CultureInfo(cultureString);

                        // Add the culture if it hasn't been added,
                        // and it's on the list of cultures installed
                        // on this machine.
                        if (!culturesToInclude.Contains(culture)
                            && Array.IndexOf(culturesInstalled, culture) >= 0)
                        {
                            culturesToInclude.Add(culture);
                        }
                    }
                    catch
                    {
                        // Not valid. Skip it.
                    }
                }
            }

            // Order list.
            culturesToInclude.Sort(new CultureComparer());

            // Fill combo box.
            cboLocale.DataSource = culturesToInclude;

            // Select default item.
            CultureInfo defaultCulture = CultureInfo.CurrentCulture;
            int lcidDefault;
            if (int.TryParse(m_defaultCultureOption, out lcidDefault))
            {
                try
                {
                    defaultCulture = new CultureInfo(lcidDefault);
                }
                catch
                {
                    // Not valid. Just keep value.
                }
            }
            else
            {
                try
                {
                    defaultCulture = new CultureInfo(m_defaultCultureOption);
                }
                catch
                {
                    // Not valid. Just keep value.
                }
            }
            // The default is parsed the same way as the options. A null or invalid default keeps
            // CurrentCulture.
            if (cboLocale.Items.Contains(defaultCulture))
            {
                // The default culture is in the list; select it.
                cboLocale.SelectedItem = defaultCulture;
            }
            else if (cboLocale.Items.Count > 0)
            {
                // The default culture is not available; select current culture.
                cboLocale.SelectedItem = m_currentCulture;
            }
        }

        private void btnOK_Click(object sender, EventArgs e)
        {
            // Store value.
            m_currentCulture = (CultureInfo)cboLocale.SelectedItem;

            // btnOK has no DialogResult of its own, so it must be set here to close the dialog.
            DialogResult = DialogResult.OK;
        }
    }
}
