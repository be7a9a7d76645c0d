/*
 * Loads one XML text value from the Configurators row picked by a fixed configurator ID, lets the
 * user edit it in a rich text box, and writes it back when OK is pressed. The constructor reads
 * the value right away, so a database failure surfaces while the form is being constructed. On OK
 * the text must be empty or well-formed XML. Empty text is stored as NULL. After the configurator
 * row is written, every Users row gets a new timestamp. An optional button passes the current text
 * through ProductGroupHelper and replaces it with the result, but nothing is saved until OK.
 */
using System;
using System.ComponentModel;
using System.Data;
using System.Drawing;
using System.Data.SqlClient;
using System.Text;
using System.Windows.Forms;
using WeltaRiaEditor.ProductGroups;
using System.Runtime.InteropServices;

namespace WeltaRiaEditor
{
    public class frmGlobalChangesSeries : Form
    {
        /// <summary>
        /// Key of the single Configurators row this dialog works on; LoadData and SaveData both put
        /// its string form into their WHERE clause.
        /// </summary>
        private Guid ConfiguratorID = new Guid("201891C3-47B7-4B32-926F-68FA57E4834F");

        /// <summary>
        /// Kept from the constructor argument; its only use here is to show or hide
        /// btnAddProductGroupInfo.
        /// </summary>
        private bool m_UseProductGroupDates;
        private EditorAppObject _appObject;

        private System.Windows.Forms.Panel panel1;
        private System.Windows.Forms.Panel panel2;
        private System.Windows.Forms.Button butCancel;
        private System.Windows.Forms.Button butOK;
        private System.Windows.Forms.RichTextBox textData;
        private System.Windows.Forms.Button btnAddProductGroupInfo;
        /// <summary>
        /// Required designer variable.
        /// </summary>
        private System.ComponentModel.Container components = null;

        public frmGlobalChangesSeries(EditorAppObject appObject, bool UseProductGroupDates)
        {
            InitializeComponent();
            _appObject = appObject;

            m_UseProductGroupDates = UseProductGroupDates;
            btnAddProductGroupInfo.Visible = m_UseProductGroupDates;

            // Runs after InitializeComponent because it writes into textData, which must already
            // exist.
            this.LoadData();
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

        private void InitializeComponent()
        {
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(frmGlobalChangesSeries));
            this.panel1 = new System.Windows.Forms.Panel();
            this.btnAddProductGroupInfo = new System.Windows.Forms.Button();
            this.butOK = new System.Windows.Forms.Button();
            this.butCancel = new System.Windows.Forms.Button();
            this.panel2 = new System.Windows.Forms.Panel();
            this.textData = new System.Windows.Forms.RichTextBox();
            this.panel1.SuspendLayout();
            this.panel2.SuspendLayout();
            this.SuspendLayout();
            // 
            // panel1
            // 
            this.panel1.Controls.Add(this.btnAddProductGroupInfo);
            this.panel1.Controls.Add(this.butOK);
            this.panel1.Controls.Add(this.butCancel);
            resources.ApplyResources(this.panel1, "panel1");
            this.panel1.Name = "panel1";
            // 
            // btnAddProductGroupInfo
            // 
            resources.ApplyResources(this.btnAddProductGroupInfo, "btnAddProductGroupInfo");
            this.btnAddProductGroupInfo.Name = "btnAddProductGroupInfo";
            this.btnAddProductGroupInfo.Click += new System.EventHandler(this.btnAddProductGroupInfo_Click);
            // 
            // butOK
            // 
            resources.ApplyResources(this.butOK, "butOK");
            this.butOK.Name = "butOK";
            this.butOK.Click += new System.EventHandler(this.butOK_Click);
            // 
            // butCancel
            // 
            resources.ApplyResources(this.butCancel, "butCancel");
            this.butCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel;
            this.butCancel.Name = "butCancel";
            // 
            // panel2
            // 
            this.panel2.Controls.Add(this.textData);
            resources.ApplyResources(this.panel2, "panel2");
            this.panel2.Name = "panel2";
            // 
            // textData
            // 
            this.textData.AcceptsTab = true;
            resources.ApplyResources(this.textData, "textData");
            this.textData.Name = "textData";
            // 
            // frmGlobalChangesSeries
            // 
            resources.ApplyResources(this, "$this");
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.Controls.Add(this.panel2);
            this.Controls.Add(this.panel1);
            this.Name = "frmGlobalChangesSeries";
            this.Load += new System.EventHandler(this.frmGlobalChangesSeries_Load);
            this.panel1.ResumeLayout(false);
            this.panel2.ResumeLayout(false);
            this.ResumeLayout(false);

        }



        #region Load and Save Data

        /// <summary>
        /// Reads only the first returned row; if there is no row or the column is NULL, textData
        /// keeps its designer default.
        /// </summary>
        private void LoadData()
        {
            using (SqlConnection ppConnection = _appObject.GetOpenCPConnection())
            {
                string strSql = "select GlobalChangesSeries from configurators where configuratorid = '" + ConfiguratorID.ToString() + "'";
                using (SqlCommand cmd = new SqlCommand(strSql, ppConnection))
                {
                    using (SqlDataReader reader = cmd.ExecuteReader())
                    {
                        if (reader.Read())
                        {
                            if (!reader.IsDBNull(0))
                            {
                                textData.Text = reader.GetString(0);
                            }

                        }
                        reader.Close();
                    }
                }
            }

        }

        /// <summary>
        /// Returns false without touching the database when validation fails, so butOK_Click leaves
        /// the dialog open; true means both updates ran.
        /// </summary>
        private bool SaveData()
        {
            bool bRet = false;

            if (ValidData())
            {
                string strSql;
                string str = null;

                // For example "<a/>" takes the parameter path, while "" takes the NULL path, so an
                // empty column is stored as NULL rather than an empty string.
                if (textData.Text.Length > 0)
                {
                    str = textData.Text;
                    strSql = "update Configurators set GlobalChangesSeries = @GlobalChangesSeries, GCSLastUpdated = GetDate() where ConfiguratorID = '" + ConfiguratorID.ToString() + "'";
                }
                else
                {
                    strSql = "update Configurators set GlobalChangesSeries = null, GCSLastUpdated = GetDate() where ConfiguratorID = '" + ConfiguratorID.ToString() + "'";
                }


                using (var ppConnection = _appObject.GetOpenCPConnection())
                {
                    using (SqlCommand cmd = new SqlCommand(strSql, ppConnection))
                    {
                        // The parameter is added only when the chosen statement references it.
                        if (str != null)
                        {
                            cmd.Parameters.AddWithValue("@GlobalChangesSeries", str);
                        }
                        cmd.ExecuteNonQuery();
                    }
                }

                // Runs on its own connection after the configurator update; the two writes are not
                // in one transaction.
                UpdateUserTimeStamps();

                bRet = true;

            }

            return bRet;

        }

        private void UpdateUserTimeStamps()
        {
            // Has no WHERE clause, so every row in Users gets the current server time.
            string strSql = "UPDATE Users SET LastUpdated = GetDate()";

            using (var ppConnection = _appObject.GetOpenCPConnection())
            {
                using (SqlCommand cmd = new SqlCommand(strSql, ppConnection))
                {
                    cmd.ExecuteNonQuery();
                }
            }


        }

        /// <summary>
        /// Treats empty text as valid; otherwise it only checks that the text parses as XML, with
        /// no schema check. Any exception from LoadXml is caught and reported.
        /// </summary>
        private bool ValidData()
        {
            bool bRet = true;

            if (textData.Text.Length > 0)
            {

                System.Xml.XmlDocument xmlDoc = new System.Xml.XmlDocument();

                try
                {
                    xmlDoc.LoadXml(textData.Text);
                }
                catch
                {
                    bRet = false;
                    MessageBox.Show("Invalid XML document.", this.Text);
                }

            }

            return bRet;
        }

        private void butOK_Click(object sender, System.EventArgs e)
        {
            if (SaveData())
            {
                // Setting DialogResult closes a modal form; on failure the form stays open after
                // the message.
                this.DialogResult = DialogResult.OK;
            }

        }
        #endregion

        private void frmGlobalChangesSeries_Load(object sender, EventArgs e)
        {
            this.Cursor = Cursors.Default;
        }

        private void btnAddProductGroupInfo_Click(object sender, EventArgs e)
        {
            // Uses the brand connection rather than the CP connection used for load and save; the
            // helper's return value replaces the whole text box content.
            using (SqlConnection connection = _appObject.GetOpenBrandPPConnection())
            {
                ProductGroupHelper helper = new ProductGroupHelper();
                textData.Text = helper.UpdateGlobalChangesSeriesXML(textData.Text, connection);
            }
        }


    }
}
