/*
 * Lets the user pick one FOB enum value from a fixed drop-down list and hands the choice back to
 * the caller. The caller constructs the form, calls Initialize with the current value, shows it as
 * a dialog and reads the FOB property afterwards. The combo box change handler writes each
 * selection into the stored value, so the property reports the current pick, or the initial value
 * if the user changed nothing. The OK and Cancel buttons close the dialog through their
 * DialogResult settings.
 */
using System;
using System.Windows.Forms;
using ZALDETIA.IDataAccess;
using TormeVex;

namespace ZALDETIA.AdministrativeUI
{
    /// <summary>
    /// Form for editing a FOB
    /// </summary>
    public class FormEditFOB : System.Windows.Forms.Form
    {
        //these constants were added for contextual help
        private System.Windows.Forms.HelpProvider hpHelpProvider;
        /// <summary>
        /// Compiled help file, and the topic inside it, that the help provider opens when the user
        /// asks for help on this form.
        /// </summary>
        private const String HELP_FILE_NAME = "BrabeRen.chm";
        private const String HELP_FILE_TOPIC = "BrabeRen/Client_Management/Ship_Methods_Form.htm";

        private System.Windows.Forms.Label lblFOB;
        private System.Windows.Forms.ComboBox cbFOB;
        private System.Windows.Forms.Button btnCancel;
        private System.Windows.Forms.Button btnOK;

        private ARemoteDataAccessSQL m_RDA;
        /// <summary>
        /// Value being edited: seeded by Initialize, overwritten on every selection change, and
        /// read back through the FOB property.
        /// </summary>
        private FOB m_eFOB;

        /// <summary/>
        private System.ComponentModel.Container components;

        #region Constructors

        /// <summary>
        /// Constructor
        /// </summary>
        public FormEditFOB()
        {
            //
            // Required for Windows Form Designer support
            //
            InitializeComponent();

            //code added for context sensitive help
            hpHelpProvider = new HelpProvider();
            // The title-bar help button appears because InitializeComponent turns off both
            // MaximizeBox and MinimizeBox.
            this.HelpButton = true;
            hpHelpProvider.HelpNamespace = HELP_FILE_NAME;
            hpHelpProvider.SetHelpKeyword(this, HELP_FILE_TOPIC);
            hpHelpProvider.SetHelpNavigator(this, HelpNavigator.Topic);
            hpHelpProvider.SetShowHelp(this, true);
        }

        #endregion

        #region Dispose

        /// <summary>
        /// Clean up any resources being used.
        /// </summary>
        protected override void Dispose(bool disposing)
        {
            if (disposing && components != null)
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        #endregion

        #region Windows Form Designer generated code
        /// <summary>
        /// Required method for Designer support - do not modify
        /// the contents of this method with the code editor.
        /// </summary>
        private void InitializeComponent()
        {
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(FormEditFOB));
            this.lblFOB = new System.Windows.Forms.Label();
            this.cbFOB = new System.Windows.Forms.ComboBox();
            this.btnCancel = new System.Windows.Forms.Button();
            this.btnOK = new System.Windows.Forms.Button();
            this.SuspendLayout();
            // 
            // lblFOB
            // 
            resources.ApplyResources(this.lblFOB, "lblFOB");
            this.lblFOB.Name = "lblFOB";
            // 
            // cbFOB
            // 
            this.cbFOB.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            resources.ApplyResources(this.cbFOB, "cbFOB");
            this.cbFOB.Name = "cbFOB";
            this.cbFOB.SelectedIndexChanged += new System.EventHandler(this.cbFOB_SelectedIndexChanged);
            // 
            // btnCancel
            // 
            this.btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel;
            resources.ApplyResources(this.btnCancel, "btnCancel");
            this.btnCancel.Name = "btnCancel";
            // 
            // btnOK
            // 
            this.btnOK.DialogResult = System.Windows.Forms.DialogResult.OK;
            resources.ApplyResources(this.btnOK, "btnOK");
            this.btnOK.Name = "btnOK";
            // 
            // FormEditFOB
            // 
            this.AcceptButton = this.btnOK;
            resources.ApplyResources(this, "$this");
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.CancelButton = this.btnCancel;
            this.Controls.Add(this.btnOK);
            this.Controls.Add(this.btnCancel);
            this.Controls.Add(this.cbFOB);
            this.Controls.Add(this.lblFOB);
            this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog;
            this.MaximizeBox = false;
            this.MinimizeBox = false;
            this.Name = "FormEditFOB";
            this.ResumeLayout(false);
        }
        #endregion

        #region Public Methods

        /// <summary>
        /// Initializes the classes
        /// </summary>
        /// <param name="rda">the remote data access object</param>
        /// <param name="fob">the FOB that's being editted; possibly FOB.NONE if it's new</param>
        public void Initialize(ARemoteDataAccessSQL rda, FOB fob)
        {
            m_RDA = rda;
            m_eFOB = fob;

            // Runs after the fields are set because the loader selects the item equal to m_eFOB.
            InitializeComboBox();
        }

        #endregion

        #region Public Properties

        /// <summary>
        /// The result FOB after editting.
        /// </summary>
        public FOB FOB { get { return m_eFOB; } }

        #endregion

        #region Private Methods

        /// <summary>
        /// Loads the FOB combo box
        /// </summary>
        private void InitializeComboBox()
        {
            // Adds every defined enum value in declaration order. Items are appended, not
            // replaced, so each call adds another full set.
            foreach (FOB e in Enum.GetValues(typeof(FOB)))
            {
                cbFOB.Items.Add(e);
                // Setting SelectedItem raises SelectedIndexChanged, which writes this same value
                // back into m_eFOB.
                if (e == m_eFOB)
                    cbFOB.SelectedItem = e;
            }
        }

        #endregion

        #region Event Handling Methods

        private void cbFOB_SelectedIndexChanged(object sender, EventArgs e)
        {
            m_eFOB = (FOB)cbFOB.SelectedItem;
        }

        #endregion
    }
}
