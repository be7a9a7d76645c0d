/*
 * Collects a name for a new standard group and, when the templates box is checked, a series,
 * product type, shape, base product type and product configuration from drop-down lists.
 * LoadComboBoxes fills each combo box alongside a list of template IDs in the same order, so a
 * combo's SelectedIndex indexes its ID list. On OK, IsValid checks the input and copies the chosen
 * IDs into the fields the public properties expose. A failed check resets those fields to -1 and
 * keeps the dialog open. While chkUseProductType is checked, the base product type follows the
 * product type selection.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Text;
using System.Windows.Forms;
using System.Data.SqlClient;
using System.Data;

namespace WeltaRiaEditor
{
    public class NewStandardGroup : System.Windows.Forms.Form
    {
        private EditorAppObject m_AO;

        private System.Windows.Forms.Label label1;
        private System.Windows.Forms.TextBox textName;
        private System.Windows.Forms.Button butOK;
        private System.Windows.Forms.Button butCancel;
        private System.Windows.Forms.GroupBox groupBox1;
        private System.Windows.Forms.Label label2;
        private System.Windows.Forms.ComboBox cboSeries;
        private System.Windows.Forms.ComboBox cboShape;
        private System.Windows.Forms.Label label4;
        private System.Windows.Forms.ComboBox cboProductType;
        private System.Windows.Forms.Label label3;
        /// <summary>
        /// Parallel to the combo boxes: SeriesIDs[i] is the ID of cboSeries.Items[i], and likewise
        /// for the other ID lists.
        /// </summary>
        private List<int> SeriesIDs;
        private List<int> ProductTypeIDs;
        private List<int> ShapeIDs;
        /// <summary>
        /// Selected IDs, -1 until IsValid fills them or a caller uses the setters; the caller reads
        /// them through the properties after OK.
        /// </summary>
        private int iSeries;
        private int iProductType;
        private int iShape;
        private System.Windows.Forms.ComboBox cboBaseProductType;
        private System.Windows.Forms.Label label5;
        private System.Windows.Forms.CheckBox chkUseProductType;
        private System.Windows.Forms.ComboBox cboProductConfig;
        private System.Windows.Forms.Label label6;
        private List<int> BaseProductTypeIDs;
        private List<int> ProductConfigIDs;
        private int iBaseProductType;
        private int iProductConfig;
        private System.Windows.Forms.CheckBox chkTemplates;
        private System.Windows.Forms.Label label7;
        private TemplateList oTemplateList;
        /// <summary>
        /// Required designer variable.
        /// </summary>
        private System.ComponentModel.Container components = null;


        public NewStandardGroup(EditorAppObject oEAO)
        {
            //
            // Required for Windows Form Designer support
            //
            InitializeComponent();
            m_AO = oEAO;
            // IDs start at -1, and IsValid leaves them there when templates are not used.
            iBaseProductType = -1;
            iProductConfig = -1;
            // Runs before the combos are filled; if the box was unchecked, this raises
            // CheckedChanged, which disables the base product type combo and copies SelectedIndex
            // -1 into it.
            chkUseProductType.Checked = true;
            iProductType = -1;
            iSeries = -1;
            iShape = -1;
            LoadComboBoxes();
        }

        /// <summary>
        /// Clean up any resources being used.
        /// </summary>
        protected override void Dispose(bool disposing)
        {
            if (disposing)
            {
                if (components != null)
                {
                    components.Dispose();
                }
            }
            base.Dispose(disposing);
        }

        /// <summary>
        /// Reads and writes the name text box directly, so a value set before ShowDialog appears in
        /// the form.
        /// </summary>
        public string StandardName
        {
            get
            {
                return textName.Text;
            }
            set
            {
                textName.Text = value;
            }
        }
        public int SeriesID
        {
            get
            {
                return iSeries;
            }
            set
            {
                iSeries = value;
            }
        }
        public int ProductTypeID
        {
            get
            {
                return iProductType;
            }
            set
            {
                iProductType = value;
            }
        }
        public int ShapeID
        {
            get
            {
                return iShape;
            }
            set
            {
                iShape = value;
            }
        }
        public int BaseProductTypeID
        {
            get
            {
                return iBaseProductType;
            }
            set
            {
                iBaseProductType = value;
            }
        }
        public int ProductConfigID
        {
            get
            {
                return iProductConfig;
            }
            set
            {
                iProductConfig = value;
            }
        }

        #region Windows Form Designer generated code
        /// <summary>
        /// Required method for Designer support - do not modify
        /// the contents of this method with the code editor.
        /// </summary>
        private void InitializeComponent()
        {
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(NewStandardGroup));
            this.label1 = new System.Windows.Forms.Label();
            this.textName = new System.Windows.Forms.TextBox();
            this.butOK = new System.Windows.Forms.Button();
            this.butCancel = new System.Windows.Forms.Button();
            this.groupBox1 = new System.Windows.Forms.GroupBox();
            this.label7 = new System.Windows.Forms.Label();
            this.cboProductConfig = new System.Windows.Forms.ComboBox();
            this.label6 = new System.Windows.Forms.Label();
            this.chkUseProductType = new System.Windows.Forms.CheckBox();
            this.cboBaseProductType = new System.Windows.Forms.ComboBox();
            this.label5 = new System.Windows.Forms.Label();
            this.cboShape = new System.Windows.Forms.ComboBox();
            this.label4 = new System.Windows.Forms.Label();
            this.cboProductType = new System.Windows.Forms.ComboBox();
            this.label3 = new System.Windows.Forms.Label();
            this.cboSeries = new System.Windows.Forms.ComboBox();
            this.label2 = new System.Windows.Forms.Label();
            this.chkTemplates = new System.Windows.Forms.CheckBox();
            this.groupBox1.SuspendLayout();
            this.SuspendLayout();
            // 
            // label1
            // 
            resources.ApplyResources(this.label1, "label1");
            this.label1.Name = "label1";
            // 
            // textName
            // 
            resources.ApplyResources(this.textName, "textName");
            this.textName.Name = "textName";
            // 
            // butOK
            // 
            resources.ApplyResources(this.butOK, "butOK");
            this.butOK.Name = "butOK";
            this.butOK.Click += new System.EventHandler(this.butOK_Click);
            // 
            // butCancel
            // 
            this.butCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel;
            resources.ApplyResources(this.butCancel, "butCancel");
            this.butCancel.Name = "butCancel";
            // 
            // groupBox1
            // 
            this.groupBox1.Controls.Add(this.label7);
            this.groupBox1.Controls.Add(this.cboProductConfig);
            this.groupBox1.Controls.Add(this.label6);
            this.groupBox1.Controls.Add(this.chkUseProductType);
            this.groupBox1.Controls.Add(this.cboBaseProductType);
            this.groupBox1.Controls.Add(this.label5);
            this.groupBox1.Controls.Add(this.cboShape);
            this.groupBox1.Controls.Add(this.label4);
            this.groupBox1.Controls.Add(this.cboProductType);
            this.groupBox1.Controls.Add(this.label3);
            this.groupBox1.Controls.Add(this.cboSeries);
            this.groupBox1.Controls.Add(this.label2);
            resources.ApplyResources(this.groupBox1, "groupBox1");
            this.groupBox1.Name = "groupBox1";
            this.groupBox1.TabStop = false;
            // 
            // label7
            // 
            resources.ApplyResources(this.label7, "label7");
            this.label7.Name = "label7";
            // 
            // cboProductConfig
            // 
            this.cboProductConfig.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            resources.ApplyResources(this.cboProductConfig, "cboProductConfig");
            this.cboProductConfig.FormattingEnabled = true;
            this.cboProductConfig.Name = "cboProductConfig";
            // 
            // label6
            // 
            resources.ApplyResources(this.label6, "label6");
            this.label6.Name = "label6";
            // 
            // chkUseProductType
            // 
            resources.ApplyResources(this.chkUseProductType, "chkUseProductType");
            this.chkUseProductType.Name = "chkUseProductType";
            this.chkUseProductType.UseVisualStyleBackColor = true;
            this.chkUseProductType.CheckedChanged += new System.EventHandler(this.chkUseProductType_CheckedChanged);
            // 
            // cboBaseProductType
            // 
            this.cboBaseProductType.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            resources.ApplyResources(this.cboBaseProductType, "cboBaseProductType");
            this.cboBaseProductType.FormattingEnabled = true;
            this.cboBaseProductType.Name = "cboBaseProductType";
            // 
            // label5
            // 
            resources.ApplyResources(this.label5, "label5");
            this.label5.Name = "label5";
            // 
            // cboShape
            // 
            this.cboShape.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            resources.ApplyResources(this.cboShape, "cboShape");
            this.cboShape.FormattingEnabled = true;
            this.cboShape.Name = "cboShape";
            // 
            // label4
            // 
            resources.ApplyResources(this.label4, "label4");
            this.label4.Name = "label4";
            // 
            // cboProductType
            // 
            this.cboProductType.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            resources.ApplyResources(this.cboProductType, "cboProductType");
            this.cboProductType.FormattingEnabled = true;
            this.cboProductType.Name = "cboProductType";
            this.cboProductType.SelectedIndexChanged += new System.EventHandler(this.cboProductType_SelectedIndexChanged);
            // 
            // label3
            // 
            resources.ApplyResources(this.label3, "label3");
            this.label3.Name = "label3";
            // 
            // cboSeries
            // 
            this.cboSeries.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            resources.ApplyResources(this.cboSeries, "cboSeries");
            this.cboSeries.FormattingEnabled = true;
            this.cboSeries.Name = "cboSeries";
            // 
            // label2
            // 
            resources.ApplyResources(this.label2, "label2");
            this.label2.Name = "label2";
            // 
            // chkTemplates
            // 
            resources.ApplyResources(this.chkTemplates, "chkTemplates");
            this.chkTemplates.Name = "chkTemplates";
            this.chkTemplates.UseVisualStyleBackColor = true;
            this.chkTemplates.CheckStateChanged += new System.EventHandler(this.chkTemplates_CheckStateChanged);
            // 
            // NewStandardGroup
            // 
            this.AcceptButton = this.butOK;
            resources.ApplyResources(this, "$this");
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.CancelButton = this.butCancel;
            this.Controls.Add(this.chkTemplates);
            this.Controls.Add(this.groupBox1);
            this.Controls.Add(this.butCancel);
            this.Controls.Add(this.butOK);
            this.Controls.Add(this.textName);
            this.Controls.Add(this.label1);
            this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle;
            this.Name = "NewStandardGroup";
            this.groupBox1.ResumeLayout(false);
            this.groupBox1.PerformLayout();
            this.ResumeLayout(false);
            this.PerformLayout();

        }
        #endregion

        private void LoadComboBoxes()
        {
            StringBuilder strSQL = new StringBuilder();
            DataSet oDSTemplate;
            oTemplateList = m_AO.DataAccess.GetAllTemplates();

            using (SqlConnection Conn = m_AO.GetOpenBrandPPConnection())
            {
                // Series come straight from the Templates table (Type 1, active only, sorted by
                // name), unlike the other lists, which come from TemplateList.
                strSQL.Append("SELECT Templates.ID AS SeriesID, Templates.DisplayName AS DisplayName FROM Templates WHERE Templates.Type = 1");
                strSQL.Append(" AND Templates.Active = 1");
                strSQL.Append(" ORDER BY Templates.DisplayName");

                using (SqlCommand Command = new SqlCommand(strSQL.ToString(), Conn))
                {
                    Command.CommandType = System.Data.CommandType.Text;
                    SqlDataAdapter sqlAdapter = new SqlDataAdapter(Command);
                    oDSTemplate = new DataSet();
                    sqlAdapter.Fill(oDSTemplate, "Templates");
                }
        }

            // SeriesIDs stays null when no series row exists; cboSeries is then empty, so IsValid
            // returns false before indexing it.
            if (oDSTemplate.Tables[0].Rows.Count > 0)
            {
                SeriesIDs = new List<int>();
                foreach (DataRow r in oDSTemplate.Tables[0].Rows)
                {
                    // The unboxing cast requires the ID column to come back as Int32.
                    SeriesIDs.Add((int)r["SeriesID"]);
                    cboSeries.Items.Add(r["DisplayName"]);
                }
            }

            ProductTypeIDs = new List<int>();
            foreach (Template tempProductType in oTemplateList.GetByType(TemplateTypes.ProductType))
            {
                // Inactive templates are skipped in both the combo and its ID list, keeping the
                // indices aligned.
                if (tempProductType.Active)
                {
                    ProductTypeIDs.Add(tempProductType.ID);
                    cboProductType.Items.Add(tempProductType.DisplayName);
                }
            }
            ShapeIDs = new List<int>();
            foreach (Template tempShape in oTemplateList.GetByType(TemplateTypes.Shape))
            {
                if (tempShape.Active)
                {
                    ShapeIDs.Add(tempShape.ID);
                    cboShape.Items.Add(tempShape.DisplayName);
                }
            }
            BaseProductTypeIDs = new List<int>();
            // The base product type combo binds to the product type combo's items, so both show
            // the same entries in the same order. BaseProductTypeIDs is an equal copy of
            // ProductTypeIDs, which lets the mirroring handlers copy SelectedIndex across.
            BaseProductTypeIDs.AddRange(ProductTypeIDs);
            cboBaseProductType.DataSource = cboProductType.Items;
            ProductConfigIDs = new List<int>();
            foreach (Template tempConfig in oTemplateList.GetByType(TemplateTypes.ProductConfig))
            {
                if (tempConfig.Active)
                {
                    ProductConfigIDs.Add(tempConfig.ID);
                    cboProductConfig.Items.Add(tempConfig.DisplayName);
                }
            }
            // A trailing Any entry maps to ID -1; for example, with three active configurations,
            // index 3 yields -1.
            ProductConfigIDs.Add(-1);
            cboProductConfig.Items.Add("Any");
        }

        /// <summary>
        /// Finds templates of the given type by BackendName, passed as a parameter, and reads the
        /// Active column of the first row. With no row it returns true, since bSuccess starts true
        /// and TryParse is never reached. A value of False parses to false and is returned. A null
        /// or unparsable value makes TryParse fail, which returns false.
        /// </summary>
        private bool IsActive(TemplateTypes eTempType, string Name)
        {
            StringBuilder strSQL = new StringBuilder();
            DataSet ds;
            bool bSuccess = true;
            strSQL.Append("SELECT * FROM Templates WHERE Templates.Type = ");
            strSQL.Append((int)eTempType);
            strSQL.Append(" AND Templates.BackendName = @BackendName;");
            using (SqlConnection Conn = m_AO.GetOpenBrandPPConnection())
            {
                using (SqlCommand Command = new SqlCommand(strSQL.ToString(), Conn))
                {
                    Command.CommandType = System.Data.CommandType.Text;
                    Command.Parameters.AddWithValue("@BackendName", (object)Name ?? string.Empty);
                    SqlDataAdapter sqlAdapter = new SqlDataAdapter(Command);
                    ds = new DataSet();
                    sqlAdapter.Fill(ds);
                }
        }

            if ((ds != null)
                && (ds.Tables != null)
                && (ds.Tables.Count > 0)
                && (ds.Tables[0].Rows != null)
                && (ds.Tables[0].Rows.Count > 0)
                && (!bool.TryParse(ds.Tables[0].Rows[0]["Active"].ToString(), out bSuccess))) return false;

            else return bSuccess;
        }

        /// <summary>
        /// Besides checking, copies each chosen index into its ID field. At the first missing
        /// selection it returns false with the earlier fields already written, and butOK_Click
        /// undoes them with ResetVariables.
        /// </summary>
        private bool IsValid()
        {
            // A name made only of spaces counts as empty.
            if (textName.Text.Trim().Length == 0)
                return false;
            // When templates are off, only the name is checked and the ID fields keep their
            // current values.
            if (chkTemplates.Checked)
            {
                if (cboProductType.SelectedIndex >= 0)
                    iProductType = ProductTypeIDs[cboProductType.SelectedIndex];
                else return false;
                if (cboSeries.SelectedIndex >= 0)
                    iSeries = SeriesIDs[cboSeries.SelectedIndex];
                else return false;
                if (cboShape.SelectedIndex >= 0)
                    iShape = ShapeIDs[cboShape.SelectedIndex];
                else return false;
                // With chkUseProductType checked, this index mirrors cboProductType, so both IDs
                // come out equal.
                if (cboBaseProductType.SelectedIndex > -1)
                    iBaseProductType = BaseProductTypeIDs[cboBaseProductType.SelectedIndex];
                else return false;
                // Choosing Any gives -1, the same value as unset.
                if (cboProductConfig.SelectedIndex > -1)
                    iProductConfig = ProductConfigIDs[cboProductConfig.SelectedIndex];
                else return false;
            }
            return true;
        }
        private void butOK_Click(object sender, System.EventArgs e)
        {
            // DialogResult OK closes the modal form; since butOK is the AcceptButton, Enter also
            // lands here.
            if (IsValid())
            {
            this.DialogResult = DialogResult.OK;
            }
            else
            {
                // Clears IDs partly filled by IsValid before the user tries again.
                this.ResetVariables();
                MessageBox.Show("Please fill out all sections.", "Invalid Input", MessageBoxButtons.OK, MessageBoxIcon.Hand);
            }
        }

        /// <summary>
        /// Checked locks the base product type and copies it from the product type by index;
        /// unchecked frees it and keeps its current selection.
        /// </summary>
        private void chkUseProductType_CheckedChanged(object sender, EventArgs e)
        {
            if (chkUseProductType.Checked)
            {
                cboBaseProductType.Enabled = false;
                cboBaseProductType.SelectedIndex = cboProductType.SelectedIndex;
            }
            else
            {
                cboBaseProductType.Enabled = true;
            }
        }

        /// <summary>
        /// Keeps the mirror in step as the product type changes; indexes match because both combos
        /// share one item list.
        /// </summary>
        private void cboProductType_SelectedIndexChanged(object sender, EventArgs e)
        {
            if (chkUseProductType.Checked)
            {
                cboBaseProductType.SelectedIndex = cboProductType.SelectedIndex;
            }
        }

        /// <summary>
        /// Turns all template controls on or off together; when on, the base product type combo
        /// stays disabled while it mirrors the product type.
        /// </summary>
        private void chkTemplates_CheckStateChanged(object sender, EventArgs e)
        {
            if (chkTemplates.Checked)
            {
                if (chkUseProductType.Checked)
                {
                    cboBaseProductType.Enabled = false;
                }
                else
                {
                    cboBaseProductType.Enabled = true;
                }
                cboProductConfig.Enabled = true;
                cboProductType.Enabled = true;
                cboSeries.Enabled = true;
                cboShape.Enabled = true;
                chkUseProductType.Enabled = true;
            }
            else
            {
                cboBaseProductType.Enabled = false;
                cboProductConfig.Enabled = false;
                cboProductType.Enabled = false;
                cboSeries.Enabled = false;
                cboShape.Enabled = false;
                chkUseProductType.Enabled = false;
            }
        }

        /// <summary>
        /// Returns every ID field to -1, the value the constructor starts with.
        /// </summary>
        private void ResetVariables()
        {
            this.iBaseProductType = -1;
            this.iProductConfig = -1;
            this.iProductType = -1;
            this.iSeries = -1;
            this.iShape = -1;

        }
    }
}
