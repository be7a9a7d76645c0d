/*
 * A dialog that gathers takeoff input (product category, product type, number wide, measurement
 * type, unit of measure, width and height) and packages it as a TouchQuoteParameters. On Load it
 * fills the category and type lists from the user data connection string in the PKToolsConfig,
 * fills the fixed unit and measurement lists, and loads the PK attribute mapping. Changing the
 * category or the inactive checkbox re-filters the type list through a DataView over a table
 * cached for the form's lifetime. OK validates first and closes with DialogResult.OK only when
 * every check passes. TestHarnessParameters then builds its result from the controls' current
 * state.
 */
using System;
using System.Drawing;
using System.Text;
using System.Data;
using System.Windows.Forms;
using System.Collections.Generic;
using System.Globalization;
using WeltaRia.UpdatePKBusinessLogic;
using System.Collections.Generic;

namespace WeltaRia.PKTestHarness
{
    /// <summary>
    /// Summary description for FormTakeoffData.
    /// </summary>
    public class FormTakeoffData : System.Windows.Forms.Form
    {
        private HelpProvider hpHelpProvider;
        /// <summary>
        /// Help file and topic wired into the HelpProvider in the constructor, so the form's help
        /// button opens this topic directly.
        /// </summary>
        const string HELP_FILE_NAME = "CalnoVio.chm";
        const string HELP_FILE_TOPIC = "CalnoVio/Intro_to_CalnoVio/Introduction_to_CalnoVio.htm";
        private PKToolsConfig m_oConfig;
        /// <summary>
        /// Loaded from the database at most once per form instance, then reused for every re-filter
        /// of the type list.
        /// </summary>
        private DataTable m_productCategories = null;
        private DataTable m_productTypes = null;

        /// <summary>
        /// Filled in Load only when a connection string exists; otherwise it stays empty, so
        /// TestHarnessParameters finds no entries and sets both attribute lists to null.
        /// </summary>
        private WBCPKAttributeMapping m_attributeMap = new WBCPKAttributeMapping();


        /// <summary> 
        /// Required designer variable.
        /// </summary>
        private System.ComponentModel.Container components = null;
        private System.Windows.Forms.ComboBox cboProductType;
        private System.Windows.Forms.ComboBox cboUOM;
        private System.Windows.Forms.ComboBox cboMeasurementType;
        private System.Windows.Forms.TextBox txtWidth;
        private System.Windows.Forms.TextBox txtHeight;
        private System.Windows.Forms.Button btn_OK;
        private System.Windows.Forms.Button btn_Cancel;
        private System.Windows.Forms.Label label1;
        private System.Windows.Forms.Label label2;
        private System.Windows.Forms.Label label3;
        private System.Windows.Forms.Label label4;
        private System.Windows.Forms.Label label5;
        private System.Windows.Forms.Label label6;
        private System.Windows.Forms.NumericUpDown udNumWide;
        private System.Windows.Forms.Label lblProductCategory;
        private System.Windows.Forms.ComboBox cboProductCategory;
        private System.Windows.Forms.CheckBox chkShowInactiveProductTypes;

        public FormTakeoffData(PKToolsConfig oConifg)
        {
            m_oConfig = oConifg;

            //
            // Required for Windows Form Designer support
            //
            InitializeComponent();

            hpHelpProvider = new HelpProvider();
            HelpButton = true;
            hpHelpProvider.HelpNamespace = HELP_FILE_NAME;
            hpHelpProvider.SetHelpKeyword((Control)this,HELP_FILE_TOPIC);
            hpHelpProvider.SetHelpNavigator((Control)this, HelpNavigator.Topic);
            hpHelpProvider.SetShowHelp((Control)this,true);

            // Set the icon of this form to be the po icon
            if ((this.ParentForm != null) && (this.ParentForm.Icon != null))
            {
                this.Icon = this.ParentForm.Icon;
            }
        }


        private void PopulateProductCategories()
        {
            // With no connection string the combo is disabled and gets no data source, so it never
            // has a selection and ValidateInputs rejects it.
            cboProductCategory.BeginUpdate();

            if(!string.IsNullOrEmpty(m_oConfig.PPlusUserDataConnectionString))
            {
                cboProductCategory.Enabled = true;
                if(m_productCategories == null)
                {
                    m_productCategories = SQLDataAccess.GetZALRINEXProductCategories(m_oConfig.PPlusUserDataConnectionString);
                }
                // DisplayMember and ValueMember are set before DataSource so the first binding
                // already shows names and yields integer IDs. Binding can raise
                // SelectedIndexChanged, which re-runs PopulateProductType.
                cboProductCategory.DisplayMember = "Name";
                cboProductCategory.ValueMember = "ZALRINEXProductCategoryID";
                cboProductCategory.DataSource = m_productCategories;
            }
            else
            {
                cboProductCategory.Enabled = false;
            }


            cboProductCategory.EndUpdate();
        }

        /// <summary>
        /// Rebinds the type combo to a fresh filtered view while trying to keep the current choice.
        /// Example: category 3 with inactive types hidden gives the filter
        /// "ZALRINEXProductCategoryID = 3 AND (Inactive IS NULL OR Inactive = 0)". A category ID of
        /// 0 or less drops the category clause, and showing inactive types with no category gives
        /// an empty filter, which shows every row.
        /// </summary>
        private void PopulateProductType()
        {
            int productType = -1;
            if(cboProductType.SelectedIndex >= 0)
            {
                // The previous type ID is read before rebinding, because replacing the DataSource
                // resets the selection.
                productType = (int)cboProductType.SelectedValue;
            }

            cboProductType.BeginUpdate();

            if (!string.IsNullOrEmpty(m_oConfig.PPlusUserDataConnectionString))
            {
                cboProductType.Enabled = true;
                if(m_productTypes == null)
                {
                    m_productTypes = SQLDataAccess.GetZALRINEXProductTypes(m_oConfig.PPlusUserDataConnectionString);
                }

                // A new view is made on each call, so the cached table itself is never filtered.
                DataView filtered = new DataView(m_productTypes);
                string filter = "";

      

                int catID = -1;
                if (cboProductCategory.SelectedValue != null)
                {
                    catID = (int)cboProductCategory.SelectedValue;
                }
                if(catID > 0)
                {
                    filter = "ZALRINEXProductCategoryID = " + catID.ToString();
                }

                if(!chkShowInactiveProductTypes.Checked)
                {
                    if(filter.Length > 0)
                    {
                        filter += " AND ";
                    }
                    filter += "(Inactive IS NULL OR Inactive = 0)";
                }

                filtered.RowFilter = filter;
                cboProductType.DisplayMember = "Name";
                cboProductType.ValueMember = "ZALRINEXProductTypeID";
                cboProductType.DataSource = filtered;

                // The earlier choice is put back only if one existed; the new filter may no longer
                // contain it.
                if(productType > 0)
                {
                    cboProductType.SelectedValue = productType;
                }

            }
            else
            {
                cboProductType.Enabled = false;
            }

            cboProductType.EndUpdate();
        }

        /// <summary>
        /// The empty first entry means "no unit"; GetUnitTakeoffData sends a UOM only when
        /// SelectedIndex is above 0. Items are appended without clearing, so this relies on Load
        /// running once.
        /// </summary>
        private void PopulateUOM()
        {
            cboUOM.Items.Add(string.Empty);
            cboUOM.Items.Add(TormeVex.ManufacturerMeasurementTypes.Imperial);
            cboUOM.Items.Add(TormeVex.ManufacturerMeasurementTypes.Metric);
        }

        private void LoadMeasurementTypes()
        {
            cboMeasurementType.BeginUpdate();
            // Cleared before refilling, so calling this again does not duplicate entries; the
            // selected item is later converted to an int.
            cboMeasurementType.Items.Clear();
            cboMeasurementType.Items.Add(TipToTipTypes.ActualWidth);
            cboMeasurementType.Items.Add(TipToTipTypes.MaximumWidth);
            cboMeasurementType.Items.Add(TipToTipTypes.MinimumWidth);
            cboMeasurementType.Items.Add(TipToTipTypes.NominalWidth);
            cboMeasurementType.EndUpdate();
        }

        /// <summary>
        /// Returns the user input required to create a new takeoff
        /// The current Takeofff User Data is included.
        /// </summary>
        internal TouchQuoteParameters TestHarnessParameters
        {
            // Casts both combo values straight to int, so it needs a selected category and type,
            // which ValidateInputs ensures before OK closes the form. An ID with no entry in the
            // attribute map yields a null list rather than an empty one.
            get
            {
                TouchQuoteParameters parameters = new TouchQuoteParameters();
                parameters.TakeOffData = GetUnitTakeoffData();
                parameters.ZALRINEXProductCategoryID = (int)cboProductCategory.SelectedValue;
                parameters.ZALRINEXProductTypeID = (int)cboProductType.SelectedValue;

                if(m_attributeMap != null && m_attributeMap.ZALRINEXProductCategoryToPKAttributes.ContainsKey(parameters.ZALRINEXProductCategoryID))
                {
                    parameters.ZALRINEXProductCategoryToPKAttributes = m_attributeMap.ZALRINEXProductCategoryToPKAttributes[parameters.ZALRINEXProductCategoryID];
                }
                else
                {
                    parameters.ZALRINEXProductCategoryToPKAttributes = null;
                }

                if (m_attributeMap != null && m_attributeMap.ZALRINEXProductTypeToPKAttributes.ContainsKey(parameters.ZALRINEXProductTypeID))
                {
                    parameters.ZALRINEXProductTypeToPKAttributes = m_attributeMap.ZALRINEXProductTypeToPKAttributes[parameters.ZALRINEXProductTypeID];
                }
                else
                {
                    parameters.ZALRINEXProductTypeToPKAttributes = null;
                }

                return parameters;
            }
        }

        /// <summary>
        /// Builds named takeoff entries in a fixed order. Nothing is emitted without a product type
        /// above 0, and the measurement type, UOM, width and height are emitted only when a
        /// measurement type is selected. Example: type 12, two wide, a measurement type chosen, the
        /// blank UOM, width "1,200.5" and empty height give ZALRINEXProductType 12, NumberWide 2,
        /// MeasurementEntryType and Width 1200.5 under a culture that uses comma grouping.
        /// </summary>
        private List<UnitTakeoffData> GetUnitTakeoffData()
        {
            List<UnitTakeoffData> TakeOffData = new List<UnitTakeoffData>();

            int SelectedProductType = ((cboProductType.SelectedValue != null) ? (int)cboProductType.SelectedValue : 0);
            // An empty selection is mapped to -1, which skips every measurement-dependent entry
            // below.
            int MeasurementType = Convert.ToInt32(cboMeasurementType.SelectedItem ?? -1);


            if (SelectedProductType > 0)
            {
                // User Entered a ProductType
                TakeOffData.Add(new UnitTakeoffData("ZALRINEXProductType", Convert.ToInt32(SelectedProductType)));

                // Check for Units - Required Piece
                if (udNumWide.Value > 0)
                    TakeOffData.Add(new UnitTakeoffData("NumberWide", udNumWide.Value));

                if (MeasurementType > -1)
                {
                    // User entered a measurement type
                    TakeOffData.Add(new UnitTakeoffData("MeasurementEntryType", MeasurementType));

                    // UOM depends completely on user interface - can be -1 or row index
                    if (cboUOM.SelectedIndex > 0)
                    {
                        TakeOffData.Add(new UnitTakeoffData("UOM", (int)cboUOM.SelectedItem));
                    }

                    // get the height and width
                    if (!string.IsNullOrEmpty(txtWidth.Text))
                    {
                        // Uses the same number styles and current culture as ValidateInputs, so
                        // text that passed validation parses here. Empty text is skipped rather
                        // than parsed.
                        TakeOffData.Add(new UnitTakeoffData("Width", decimal.Parse(txtWidth.Text, NumberStyles.Float | NumberStyles.AllowThousands)));
                    }
                    if (!string.IsNullOrEmpty(txtHeight.Text))
                    {
                        TakeOffData.Add(new UnitTakeoffData("Height", decimal.Parse(txtHeight.Text, NumberStyles.Float | NumberStyles.AllowThousands)));
                    }
                }
            }
            return TakeOffData;
        }

        /// <summary>
        /// DialogResult is set only on success, so invalid input leaves the dialog open. Cancel is
        /// handled by the designer-assigned CancelButton.
        /// </summary>
        private void btn_OK_Click(object sender, EventArgs e)
        {
            // Validate the data. If good, close this form, else don't.
            if(ValidateInputs())
            {
                this.DialogResult = DialogResult.OK;
                this.Close();
            }
        }


        /// <summary>
        /// Runs every check and collects all failures before showing them in one message box, so
        /// the user sees every problem at once.
        /// </summary>
        private bool ValidateInputs()
        {
            StringBuilder badValues = new StringBuilder();
            badValues.AppendLine("The following fields have invalid values:");

            bool eventualReturnValue = true;

            decimal result;

           // if the widthandheight are required, then the user would enter them in the textboxes
            if(udNumWide.Value > 0 && !decimal.TryParse(txtWidth.Text, NumberStyles.Float | NumberStyles.AllowThousands, CultureInfo.CurrentCulture, out result))
            {
                badValues.AppendLine("Width must be a valid number. Current Value: \"" + txtWidth.Text + "\"");
                eventualReturnValue = false;
            }

            // if the widthandheight are required, then the user would enter them in the textboxes
            if (udNumWide.Value > 0 && !decimal.TryParse(txtHeight.Text, NumberStyles.Float | NumberStyles.AllowThousands, CultureInfo.CurrentCulture, out result))
            {
                badValues.AppendLine("Height must be a valid number. Current Value \"" + txtHeight.Text + "\"");
                eventualReturnValue = false;
            }

            // ProductCategory, ProductType
            if(cboProductCategory.SelectedIndex < 0)
            {
                badValues.AppendLine("A category must be selected.");
                eventualReturnValue = false;
            }

            if(cboProductType.SelectedIndex < 0)
            {
                badValues.AppendLine("A product type must be selected.");
                eventualReturnValue = false;
            }



            if(!eventualReturnValue)
            {
                // Passing this form as owner keeps the message in front of the dialog.
                MessageBox.Show(this, badValues.ToString(), "Invalid Takeoff Data");
                return false;
            }
            else
            {
                // Everything is ok.
                return true;
            }
        }

        

        /// <summary>
        /// Categories are filled before types so the first type filter can read the selected
        /// category. The attribute mapping is loaded only when a connection string is configured.
        /// </summary>
        private void FormTakeoffData_Load(object sender, EventArgs e)
        {
            PopulateProductCategories();
            PopulateProductType();
            PopulateUOM();
            LoadMeasurementTypes();

            if(!string.IsNullOrEmpty(m_oConfig.PPlusUserDataConnectionString))
            {
                SQLDataAccess.PopulatePKAttributeMapping(m_oConfig.PPlusUserDataConnectionString, m_attributeMap);
            }
        }

        /// <summary>
        /// Re-filters so inactive types appear or disappear while the chosen type is kept where
        /// possible.
        /// </summary>
        private void chkShowInactiveProductTypes_CheckedChanged(object sender, EventArgs e)
        {
            PopulateProductType();
        }

        /// <summary>
        /// A new category narrows the type list to that category's rows.
        /// </summary>
        private void cboProductCategory_SelectedIndexChanged(object sender, EventArgs e)
        {
            PopulateProductType();
        }

        /// <summary>
        /// Clean up any resources being used.
        /// </summary>
        protected override void Dispose(bool disposing)
        {
            // Designer components are released only on an explicit dispose, not when called from a
            // finalizer.
            if (disposing)
            {
                if (components != null)
                {
                    components.Dispose();
                }
            }
            base.Dispose(disposing);
        }

        #region Windows Form Designer generated code
        /// <summary>
        /// Required method for Designer support - do not modify
        /// the contents of this method with the code editor.
        /// </summary>
        private void InitializeComponent()
        {
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(FormTakeoffData));
            this.cboProductType = new System.Windows.Forms.ComboBox();
            this.cboUOM = new System.Windows.Forms.ComboBox();
            this.cboMeasurementType = new System.Windows.Forms.ComboBox();
            this.txtWidth = new System.Windows.Forms.TextBox();
            this.txtHeight = new System.Windows.Forms.TextBox();
            this.btn_OK = new System.Windows.Forms.Button();
            this.btn_Cancel = new System.Windows.Forms.Button();
            this.label1 = new System.Windows.Forms.Label();
            this.label2 = new System.Windows.Forms.Label();
            this.label3 = new System.Windows.Forms.Label();
            this.label4 = new System.Windows.Forms.Label();
            this.label5 = new System.Windows.Forms.Label();
            this.label6 = new System.Windows.Forms.Label();
            this.udNumWide = new System.Windows.Forms.NumericUpDown();
            this.lblProductCategory = new System.Windows.Forms.Label();
            this.cboProductCategory = new System.Windows.Forms.ComboBox();
            this.chkShowInactiveProductTypes = new System.Windows.Forms.CheckBox();
            ((System.ComponentModel.ISupportInitialize)(this.udNumWide)).BeginInit();
            this.SuspendLayout();
            // 
            // cboProductType
            // 
            resources.ApplyResources(this.cboProductType, "cboProductType");
            this.cboProductType.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            this.cboProductType.FormattingEnabled = true;
            this.cboProductType.Name = "cboProductType";
            // 
            // cboUOM
            // 
            resources.ApplyResources(this.cboUOM, "cboUOM");
            this.cboUOM.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            this.cboUOM.FormattingEnabled = true;
            this.cboUOM.Name = "cboUOM";
            // 
            // cboMeasurementType
            // 
            resources.ApplyResources(this.cboMeasurementType, "cboMeasurementType");
            this.cboMeasurementType.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            this.cboMeasurementType.FormattingEnabled = true;
            this.cboMeasurementType.Name = "cboMeasurementType";
            // 
            // txtWidth
            // 
            resources.ApplyResources(this.txtWidth, "txtWidth");
            this.txtWidth.Name = "txtWidth";
            // 
            // txtHeight
            // 
            resources.ApplyResources(this.txtHeight, "txtHeight");
            this.txtHeight.Name = "txtHeight";
            // 
            // btn_OK
            // 
            resources.ApplyResources(this.btn_OK, "btn_OK");
            this.btn_OK.Name = "btn_OK";
            this.btn_OK.UseVisualStyleBackColor = true;
            this.btn_OK.Click += new System.EventHandler(this.btn_OK_Click);
            // 
            // btn_Cancel
            // 
            resources.ApplyResources(this.btn_Cancel, "btn_Cancel");
            this.btn_Cancel.DialogResult = System.Windows.Forms.DialogResult.Cancel;
            this.btn_Cancel.Name = "btn_Cancel";
            this.btn_Cancel.UseVisualStyleBackColor = true;
            // 
            // label1
            // 
            resources.ApplyResources(this.label1, "label1");
            this.label1.Name = "label1";
            // 
            // label2
            // 
            resources.ApplyResources(this.label2, "label2");
            this.label2.Name = "label2";
            // 
            // label3
            // 
            resources.ApplyResources(this.label3, "label3");
            this.label3.Name = "label3";
            // 
            // label4
            // 
            resources.ApplyResources(this.label4, "label4");
            this.label4.Name = "label4";
            // 
            // label5
            // 
            resources.ApplyResources(this.label5, "label5");
            this.label5.Name = "label5";
            // 
            // label6
            // 
            resources.ApplyResources(this.label6, "label6");
            this.label6.Name = "label6";
            // 
            // udNumWide
            // 
            resources.ApplyResources(this.udNumWide, "udNumWide");
            this.udNumWide.Minimum = new decimal(new int[] {
            1,
            0,
            0,
            0});
            this.udNumWide.Name = "udNumWide";
            this.udNumWide.Value = new decimal(new int[] {
            1,
            0,
            0,
            0});
            // 
            // lblProductCategory
            // 
            resources.ApplyResources(this.lblProductCategory, "lblProductCategory");
            this.lblProductCategory.Name = "lblProductCategory";
            // 
            // cboProductCategory
            // 
            resources.ApplyResources(this.cboProductCategory, "cboProductCategory");
            this.cboProductCategory.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            this.cboProductCategory.FormattingEnabled = true;
            this.cboProductCategory.Name = "cboProductCategory";
            this.cboProductCategory.SelectedIndexChanged += new System.EventHandler(this.cboProductCategory_SelectedIndexChanged);
            // 
            // chkShowInactiveProductTypes
            // 
            resources.ApplyResources(this.chkShowInactiveProductTypes, "chkShowInactiveProductTypes");
            this.chkShowInactiveProductTypes.Name = "chkShowInactiveProductTypes";
            this.chkShowInactiveProductTypes.UseVisualStyleBackColor = true;
            this.chkShowInactiveProductTypes.CheckedChanged += new System.EventHandler(this.chkShowInactiveProductTypes_CheckedChanged);
            // 
            // FormTakeoffData
            // 
            resources.ApplyResources(this, "$this");
            this.AcceptButton = this.btn_OK;
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.CancelButton = this.btn_Cancel;
            this.Controls.Add(this.chkShowInactiveProductTypes);
            this.Controls.Add(this.lblProductCategory);
            this.Controls.Add(this.cboProductCategory);
            this.Controls.Add(this.udNumWide);
            this.Controls.Add(this.label6);
            this.Controls.Add(this.label5);
            this.Controls.Add(this.label4);
            this.Controls.Add(this.label3);
            this.Controls.Add(this.label2);
            this.Controls.Add(this.label1);
            this.Controls.Add(this.btn_Cancel);
            this.Controls.Add(this.btn_OK);
            this.Controls.Add(this.txtHeight);
            this.Controls.Add(this.txtWidth);
            this.Controls.Add(this.cboMeasurementType);
            this.Controls.Add(this.cboUOM);
            this.Controls.Add(this.cboProductType);
            this.Name = "FormTakeoffData";
            this.Load += new System.EventHandler(this.FormTakeoffData_Load);
            ((System.ComponentModel.ISupportInitialize)(this.udNumWide)).EndInit();
            this.ResumeLayout(false);
            this.PerformLayout();
        }
        #endregion
    }
}
