using System;
using System.Data;
using System.Data.SqlClient;
using System.Collections.Generic;
using System.Drawing;
using System.Linq;
using System.ComponentModel;
using System.Windows.Forms;

using TormeVex;
using TormeVex.Brands;

namespace WeltaRiaEditor.Parts
{
    /// <summary>
    /// A form for choosing which part brands are associated with which PK brands
    /// </summary>
    public class PartBrandMappingForm : System.Windows.Forms.Form
    {
        #region PartBrand class

        /// <summary>
        /// Holds one row from GetAllPartBrands. Instances are placed directly into the list boxes.
        /// </summary>
        private class PartBrand
        {
            private int m_iID;
            private string m_sName;

            #region Accessors and Mutators

            public int ID
            {
                get { return m_iID; }
                set { m_iID = value; }
            }
            public string Name
            {
                get { return m_sName; }
                set { m_sName = value; }
            }

            #endregion
            #region Constructors

            /// <summary>
            /// An ID of -1 marks a brand with no database ID. RefreshBrandsForPKBrandsListBox never
            /// shows such a brand as associated.
            /// </summary>
            public PartBrand()
                : this(-1, string.Empty)
            {
            }
            public PartBrand(int pID, string pName)
            {
                ID = pID;
                Name = pName;
            }

            #endregion
            #region Overrides

            /// <summary>
            /// The ListBox shows ToString and, with Sorted set, orders items by it. The lists
            /// therefore display and sort by Name.
            /// </summary>
            public override string ToString()
            {
                return Name;
            }

            #endregion
        }

        #endregion
        #region Private Member Variables

        private EditorAppObject m_oAO;
        private SqlConnection m_oPartConn;
        private SqlConnection m_oParadigmConn;
        private List<PartBrand> m_lAvailablePartBrands = new List<PartBrand>();
        /// <summary>
        /// Each list holds part brand IDs for one PK brand. An empty list means that PK brand has
        /// no links and is saved as such.
        /// </summary>
        private Dictionary<int, List<int>> m_dctPKBrandsToBrands = new Dictionary<int, List<int>>(); // Key is PK Brand ID, BrandIDs make up a list

        #endregion
        #region Designer Variables

        private System.ComponentModel.IContainer components = null;
        private System.Windows.Forms.Button btnRemoveAllBrands;
        private System.Windows.Forms.Button btnAddAllBrands;
        private System.Windows.Forms.Label lblPKBrands;
        private System.Windows.Forms.ListBox lstPKBrands;
        private System.Windows.Forms.Label lblAvailableBrands;
        private System.Windows.Forms.Label lblAssociatedBrands;
        private System.Windows.Forms.Button btnAccept;
        private System.Windows.Forms.Button btnCancel;
        private System.Windows.Forms.Button btnAdd;
        private System.Windows.Forms.Button btnRemove;
        private System.Windows.Forms.ListBox lstBrandsForPKBrand;
        private System.Windows.Forms.ListBox lstAvailableBrands;

        #endregion
        #region Constructors

        /// <summary>
        /// Initializes a new instance of <see cref="PartBrandMappingForm"/> with the specified application object.
        /// </summary>
        /// <param name="AppObject">The application object.</param>
        public PartBrandMappingForm(EditorAppObject AppObject)
        {
            InitializeComponent();

            m_oAO = AppObject;
            m_oParadigmConn = new SqlConnection(AppObject.Config.ParadigmPlusConnectionString);
            // Both connections stay open for the life of the form and are disposed in FormClosing.
            m_oParadigmConn.Open();
            m_oPartConn = new SqlConnection(AppObject.Config.PartsConnectionString);
            m_oPartConn.Open();
        }

        #endregion

        #region Private Methods

        /// <summary>
        /// This method populates the m_dctPKBrandsToBrands data structure to reflect the current settings in the database
        /// </summary>
        private void PopulatePartBrandsForPKBrands()
        {
            m_dctPKBrandsToBrands.Clear();

            foreach (Brand oPKBrand in m_oAO.Brands)
            {
                List<int> lstPartBrandIDs = new List<int>();

                SqlCommand oCmd = new SqlCommand("GetPartBrandIDsForPKBrand", m_oPartConn);
                oCmd.CommandType = CommandType.StoredProcedure;
                oCmd.Parameters.AddWithValue("@PKBrandID", oPKBrand.BrandID);

                // The reader must be closed before the next command runs on m_oPartConn, because a
                // SqlConnection allows one open reader at a time unless MARS is enabled.
                SqlDataReader oDR = oCmd.ExecuteReader();
                while (oDR.Read())
                {
                    lstPartBrandIDs.Add(Convert.ToInt32(oDR["ID"]));
                }
                oDR.Close();

                // Add throws if m_oAO.Brands yields the same BrandID twice.
                m_dctPKBrandsToBrands.Add(oPKBrand.BrandID, lstPartBrandIDs);
            }
        }

        /// <summary>
        /// This method populates the m_lAvailablePartBrands data structure with all the brands in the database
        /// </summary>
        private void PopulatePartBrands()
        {
            m_lAvailablePartBrands.Clear();

            SqlCommand oCmd = new SqlCommand("GetAllPartBrands", m_oPartConn);
            // A timeout of 900 seconds gives this query up to 15 minutes, against the 30-second
            // default.
            oCmd.CommandTimeout = 900;
            oCmd.CommandType = CommandType.StoredProcedure;

            SqlDataReader oDR = oCmd.ExecuteReader();
            while (oDR.Read())
            {
                PartBrand oPartBrand = new PartBrand();
                oPartBrand.ID = Convert.ToInt32(oDR["ID"]);
                oPartBrand.Name = (string)oDR["BrandName"];
                m_lAvailablePartBrands.Add(oPartBrand);
            }
            oDR.Close();
        }

        private void RefreshPKBrandsListBox()
        {
            // First, clear the list control
            lstPKBrands.Items.Clear();

            // Now, add the brands
            foreach (Brand oBrand in m_oAO.Brands)
            {
                lstPKBrands.Items.Add(oBrand);
            }
        }

        /// <summary>
        /// The available list is refreshed as well, because it depends on every PK brand's links,
        /// not only this one's.
        /// </summary>
        private void RefreshBrandsForPKBrandsListBox(int iPKBrandID)
        {
            lstBrandsForPKBrand.Items.Clear();

            // Add to the associated brands list control
            foreach (int iPartBrandID in m_dctPKBrandsToBrands[iPKBrandID])
            {
                // Find returns null for a mapped ID that GetAllPartBrands did not return. That ID
                // is not shown, but it stays in the dictionary and SaveData writes it back.
                PartBrand oPartBrand = m_lAvailablePartBrands.Find((oBrand) => oBrand.ID == iPartBrandID);

                // Don't want to accidentally accept brandless (ID == -1) brands
                if (oPartBrand != null && oPartBrand.ID != -1)
                {
                    lstBrandsForPKBrand.Items.Add(oPartBrand);
                }
            }
            RefreshAvailableBrandsListBox();
        }

        private void RefreshAvailableBrandsListBox()
        {
            lstAvailableBrands.Items.Clear();

            // Get all associated part brands
            List<int> lstAssocPartBrandIDs = GetAllAssociatedPartBrandIDs();

            // Add to the available brands list control those brands that are not associated with any PK brand
            foreach (PartBrand oPartBrand in m_lAvailablePartBrands)
            {
                // A part brand linked to any PK brand is left out here. Through these lists a part
                // brand can therefore be linked to at most one PK brand, and Add never creates
                // duplicates.
                if (!lstAssocPartBrandIDs.Contains(oPartBrand.ID))
                {
                    lstAvailableBrands.Items.Add(oPartBrand);
                }
            }
        }

        /// <summary>
        /// Method <c>GetAllAssociatedPartBrandIDs</c> returns a list of all of the brand IDs for all of the PK brands.
        /// </summary>
        private List<int> GetAllAssociatedPartBrandIDs()
        {
            // The result can contain the same ID more than once if it appears under several PK
            // brands. Contains still works on it.
            List<int> lstAssocPartBrandIDs = new List<int>();
            foreach (List<int> lstPartBrandIDs in m_dctPKBrandsToBrands.Values)
            {
                lstAssocPartBrandIDs.AddRange(lstPartBrandIDs);
            }
            return lstAssocPartBrandIDs;
        }

        /// <summary>
        /// The PK brand list itself stays enabled, so a brand can still be picked to turn these
        /// controls back on.
        /// </summary>
        private void EnableDisableBrandSelection(bool Enable)
        {
            lblAssociatedBrands.Enabled = Enable;
            lblAvailableBrands.Enabled = Enable;
            lstBrandsForPKBrand.Enabled = Enable;
            lstAvailableBrands.Enabled = Enable;
            btnAdd.Enabled = Enable;
            btnRemove.Enabled = Enable;
            btnAddAllBrands.Enabled = Enable;
            btnRemoveAllBrands.Enabled = Enable;
        }

        /// <summary>
        /// Each PK brand's rows are deleted, then reinserted from its in-memory list, so the
        /// database ends up matching the dictionary. Only PK brands that are keys in the dictionary
        /// are touched, and an empty list leaves that brand with no rows.
        /// </summary>
        private void SaveData()
        {
            // All changes run in one transaction; disposing it uncommitted rolls everything back.
            using (SqlTransaction oTrans = m_oPartConn.BeginTransaction())
            {
                // For each PK Brand mapping record, delete all associated records in the database
                foreach (KeyValuePair<int, List<int>> oKVP in m_dctPKBrandsToBrands)
                {
                    int iPKBrandID = oKVP.Key;
                    List<int> lstPartBrandIDs = oKVP.Value;

                    SqlCommand oCmd = new SqlCommand("DeletePKBrandsToBrands", m_oPartConn, oTrans);
                    oCmd.CommandType = CommandType.StoredProcedure;
                    oCmd.Parameters.AddWithValue("@PKBrandID", iPKBrandID);
                    oCmd.ExecuteNonQuery();

                    foreach (int iPartBrandID in lstPartBrandIDs)
                    {
                        oCmd = new SqlCommand("InsertPKBrandsToBrands", m_oPartConn, oTrans);
                        oCmd.CommandType = CommandType.StoredProcedure;
                        oCmd.Parameters.AddWithValue("@PKBrandID", iPKBrandID);
                        oCmd.Parameters.AddWithValue("@PartBrandID", iPartBrandID);
                        oCmd.ExecuteNonQuery();
                    }
                }
                oTrans.Commit();
            }
        }
        #endregion

        #region Event Handlers

        private void lstPKBrands_SelectedIndexChanged(object sender, EventArgs e)
        {
            // If there is not a brand selected in the lstPKBrands box, disable the brand selection boxes, and exit
            if (lstPKBrands.SelectedItem == null)
            {
                EnableDisableBrandSelection(false);
                return;
            }

            // Refresh the contents of the BrandsForPKBrand listbox
            int iPKBrandID = ((Brand)lstPKBrands.SelectedItem).BrandID;
            RefreshBrandsForPKBrandsListBox(iPKBrandID);
            EnableDisableBrandSelection(true);
        }

        /// <summary>
        /// This method removes all associated brands from the selected PK brand.
        /// </summary>
        /// <param name="sender">The sender.</param>
        /// <param name="e">Parameters associated with this event.</param>
        private void btnRemoveAllBrands_Click(object sender, EventArgs e)
        {
            if (lstPKBrands.SelectedItem != null)
            {
                int iPKBrandID = ((Brand)lstPKBrands.SelectedItem).BrandID;
                // The indexer throws KeyNotFoundException if the selected brand was not a key at
                // load time. Keys and list items both come from m_oAO.Brands.
                m_dctPKBrandsToBrands[iPKBrandID].Clear();

                RefreshBrandsForPKBrandsListBox(iPKBrandID);
            }
        }

        /// <summary>
        /// This method removes all selected brands from the selected PK brand.
        /// </summary>
        /// <param name="sender">The sender.</param>
        /// <param name="e">Parameters associated with this event.</param>
        private void btnRemove_Click(object sender, EventArgs e)
        {
            if (lstPKBrands.SelectedItem != null)
            {
                int iPKBrandID = ((Brand)lstPKBrands.SelectedItem).BrandID;

                // If any brands were removed, refresh the list box
                bool blRemoved = false;

                // go through the lstBrandsForPKBrand and remove any selected brands from the mapping dictionary
                foreach (PartBrand oPartBrand in lstBrandsForPKBrand.SelectedItems)
                {
                    // List.Remove drops only the first matching ID and returns false if the ID is
                    // absent.
                    m_dctPKBrandsToBrands[iPKBrandID].Remove(oPartBrand.ID);
                    blRemoved = true;
                }

                if (blRemoved)
                { 
                    RefreshBrandsForPKBrandsListBox(iPKBrandID);
                }
            }
        }

        /// <summary>
        /// This method adds the brands that are selected in the lstAvailableBrands list box to the selected PK brand.
        /// </summary>
        /// <param name="sender">The sender.</param>
        /// <param name="e">Parameters associated with this event.</param>
        private void btnAdd_Click(object sender, EventArgs e)
        {
            if (lstPKBrands.SelectedItem != null)
            {
                int iPKBrandID = ((Brand)lstPKBrands.SelectedItem).BrandID;

                // If any brands were added, refresh the list box
                bool blAdded = false;

                // go through the lstAvailableBrands and add any selected brands to the mapping dictionary
                foreach (PartBrand oPartBrand in lstAvailableBrands.SelectedItems)
                {
                    m_dctPKBrandsToBrands[iPKBrandID].Add(oPartBrand.ID);
                    blAdded = true;
                }

                if (blAdded)
                { 
                    RefreshBrandsForPKBrandsListBox(iPKBrandID);
                }
            }
        }

        /// <summary>
        /// This method adds all available part brands to the selected PK brand.
        /// </summary>
        /// <param name="sender">The sender.</param>
        /// <param name="e">Parameters associated with this event.</param>
        private void btnAddAllBrands_Click(object sender, EventArgs e)
        {
            if (lstPKBrands.SelectedItem != null)
            {
                int iPKBrandID = ((Brand)lstPKBrands.SelectedItem).BrandID;

                // If any brands were added, refresh the list box
                bool blAdded = false;

                // go through the lstAvailableBrands and add all brands to the mapping dictionary
                foreach (PartBrand oPartBrand in lstAvailableBrands.Items)
                {
                    // This loop only changes the dictionary, not lstAvailableBrands.Items. The
                    // items are rebuilt after the loop, so enumerating them here does not fail.
                    m_dctPKBrandsToBrands[iPKBrandID].Add(oPartBrand.ID);
                    blAdded = true;
                }

                if (blAdded)
                { 
                    RefreshBrandsForPKBrandsListBox(iPKBrandID);
                }
            }
        }

        private void btnAccept_Click(object sender, EventArgs e)
        {
            // Make sure the special 'Main PK Brand' with a brand ID of 0 has no associated brands
            if (m_dctPKBrandsToBrands.ContainsKey(0) && m_dctPKBrandsToBrands[0].Count > 0)
            {
                string sMessage = "You have part brands associated with the special PK brand {0}. This special PK brand does not support part associations. Remove the associations to continue.";

                // find the name in the list
                string sMainPKName = "Main PK";
                // This falls back to "Main PK" when no listed brand has BrandID 0.
                foreach (Brand oBrand in lstPKBrands.Items)
                {
                    if (oBrand.BrandID == 0)
                    {
                        sMainPKName = oBrand.DisplayName;
                        break;
                    }
                }

                // replace the token with the name of the special brand
                sMessage = String.Format(sMessage, sMainPKName);

                // notify the user and prevent the dialog from closing
                MessageBox.Show(this, sMessage, this.Text);
                // btnAccept has DialogResult.OK set in the designer, so the form would close after
                // this handler returns. Resetting it to None keeps the dialog open until the user
                // removes the links.
                DialogResult = DialogResult.None;
                return;
            }

            // Save part brand that are mapped to PK brands to database
            try
            {
                SaveData();
            }
            catch (SqlException ex)
            {
                MessageBox.Show(this, ex.Message, this.Text);
                DialogResult = DialogResult.None;
            }
        }

        private void PartBrandMappingForm_Load(object sender, EventArgs e)
        {
            this.Cursor = Cursors.WaitCursor;

            // Both data structures must be filled before the list boxes. Setting SelectedIndex
            // below raises SelectedIndexChanged, which reads the dictionary and the part brand
            // list.
            PopulatePartBrandsForPKBrands();
            PopulatePartBrands();
            RefreshPKBrandsListBox();

            if (lstPKBrands.Items.Count > 0)
            {
                // This raises lstPKBrands_SelectedIndexChanged, which fills the two brand lists
                // and enables them.
                lstPKBrands.SelectedIndex = 0;
            }
            else
            {
                // With no PK brands there is nothing to link to, so the selection controls stay
                // disabled.
                EnableDisableBrandSelection(false);
            }

            this.Cursor = Cursors.Default;
        }

        private void PartBrandMappingForm_FormClosing(object sender, FormClosingEventArgs e)
        {
            // Disposing closes each connection. The null checks cover a constructor that threw
            // before assigning a connection.
            if (m_oParadigmConn != null)
            {
                m_oParadigmConn.Dispose();
            }
            if (m_oPartConn != null)
            {
                m_oPartConn.Dispose();
            }
        }

        #endregion

        #region Designer

        /// <summary>
        /// Clean up any resources being used.
        /// </summary>
        /// <param name="disposing">true if managed resources should be disposed; otherwise, false.</param>
        protected override void Dispose(bool disposing)
        {
            if (disposing && (components != null))
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        private void InitializeComponent()
        {
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(PartBrandMappingForm));
            this.btnRemoveAllBrands = new System.Windows.Forms.Button();
            this.btnAddAllBrands = new System.Windows.Forms.Button();
            this.lblPKBrands = new System.Windows.Forms.Label();
            this.lstPKBrands = new System.Windows.Forms.ListBox();
            this.lblAvailableBrands = new System.Windows.Forms.Label();
            this.lblAssociatedBrands = new System.Windows.Forms.Label();
            this.btnAccept = new System.Windows.Forms.Button();
            this.btnCancel = new System.Windows.Forms.Button();
            this.btnAdd = new System.Windows.Forms.Button();
            this.btnRemove = new System.Windows.Forms.Button();
            this.lstBrandsForPKBrand = new System.Windows.Forms.ListBox();
            this.lstAvailableBrands = new System.Windows.Forms.ListBox();
            this.SuspendLayout();
            // 
            // btnRemoveAllBrands
            // 
            resources.ApplyResources(this.btnRemoveAllBrands, "btnRemoveAllBrands");
            this.btnRemoveAllBrands.Name = "btnRemoveAllBrands";
            this.btnRemoveAllBrands.Click += new System.EventHandler(this.btnRemoveAllBrands_Click);
            // 
            // btnAddAllBrands
            // 
            resources.ApplyResources(this.btnAddAllBrands, "btnAddAllBrands");
            this.btnAddAllBrands.Name = "btnAddAllBrands";
            this.btnAddAllBrands.Click += new System.EventHandler(this.btnAddAllBrands_Click);
            // 
            // lblPKBrands
            // 
            resources.ApplyResources(this.lblPKBrands, "lblPKBrands");
            this.lblPKBrands.Name = "lblPKBrands";
            // 
            // lstPKBrands
            // 
            resources.ApplyResources(this.lstPKBrands, "lstPKBrands");
            this.lstPKBrands.Name = "lstPKBrands";
            this.lstPKBrands.Sorted = true;
            this.lstPKBrands.SelectedIndexChanged += new System.EventHandler(this.lstPKBrands_SelectedIndexChanged);
            // 
            // lblAvailableBrands
            // 
            resources.ApplyResources(this.lblAvailableBrands, "lblAvailableBrands");
            this.lblAvailableBrands.Name = "lblAvailableBrands";
            // 
            // lblAssociatedBrands
            // 
            resources.ApplyResources(this.lblAssociatedBrands, "lblAssociatedBrands");
            this.lblAssociatedBrands.Name = "lblAssociatedBrands";
            // 
            // btnAccept
            // 
            resources.ApplyResources(this.btnAccept, "btnAccept");
            this.btnAccept.DialogResult = System.Windows.Forms.DialogResult.OK;
            this.btnAccept.Name = "btnAccept";
            this.btnAccept.Click += new System.EventHandler(this.btnAccept_Click);
            // 
            // btnCancel
            // 
            resources.ApplyResources(this.btnCancel, "btnCancel");
            this.btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel;
            this.btnCancel.Name = "btnCancel";
            // 
            // btnAdd
            // 
            resources.ApplyResources(this.btnAdd, "btnAdd");
            this.btnAdd.Name = "btnAdd";
            this.btnAdd.Click += new System.EventHandler(this.btnAdd_Click);
            // 
            // btnRemove
            // 
            resources.ApplyResources(this.btnRemove, "btnRemove");
            this.btnRemove.Name = "btnRemove";
            this.btnRemove.Click += new System.EventHandler(this.btnRemove_Click);
            // 
            // lstBrandsForPKBrand
            // 
            resources.ApplyResources(this.lstBrandsForPKBrand, "lstBrandsForPKBrand");
            this.lstBrandsForPKBrand.Name = "lstBrandsForPKBrand";
            this.lstBrandsForPKBrand.SelectionMode = System.Windows.Forms.SelectionMode.MultiSimple;
            this.lstBrandsForPKBrand.Sorted = true;
            // 
            // lstAvailableBrands
            // 
            resources.ApplyResources(this.lstAvailableBrands, "lstAvailableBrands");
            this.lstAvailableBrands.Name = "lstAvailableBrands";
            this.lstAvailableBrands.SelectionMode = System.Windows.Forms.SelectionMode.MultiSimple;
            this.lstAvailableBrands.Sorted = true;
            // 
            // PartBrandMappingForm
            // 
            resources.ApplyResources(this, "$this");
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.Controls.Add(this.btnRemoveAllBrands);
            this.Controls.Add(this.btnAddAllBrands);
            this.Controls.Add(this.lblPKBrands);
            this.Controls.Add(this.lstPKBrands);
            this.Controls.Add(this.lblAvailableBrands);
            this.Controls.Add(this.lblAssociatedBrands);
            this.Controls.Add(this.btnAccept);
            this.Controls.Add(this.btnCancel);
            this.Controls.Add(this.btnAdd);
            this.Controls.Add(this.btnRemove);
            this.Controls.Add(this.lstBrandsForPKBrand);
            this.Controls.Add(this.lstAvailableBrands);
            this.MaximizeBox = false;
            this.MinimizeBox = false;
            this.Name = "PartBrandMappingForm";
            this.FormClosing += new System.Windows.Forms.FormClosingEventHandler(this.PartBrandMappingForm_FormClosing);
            this.Load += new System.EventHandler(this.PartBrandMappingForm_Load);
            this.ResumeLayout(false);
        }

        #endregion
    }
}
