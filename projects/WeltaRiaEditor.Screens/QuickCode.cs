/*
 * Shows quick codes from two tables, QuickCode and FullyConfiguredQuickCodes, in one list, and
 * works in one of two modes fixed at construction. In management mode the Add, Edit and Delete
 * buttons open the AddQuickCode dialog or delete a row, then reload the list. In selection mode
 * only OK and Cancel show, and a successful OK stores the chosen row in SelectedQuickCode. Every
 * database action gets a new open connection from the app object inside a using block and passes
 * it down to the helpers. The same ID exclusion filter is applied to both queries.
 */
using System;
using System.Collections.Generic;
using System.Drawing;
using System.Data;
using System.Windows.Forms;
using System.Data.SqlClient;
using System.IO;
using System.Text;
using TormeVex;
using WeltaRia.BusinessLogic;

namespace WeltaRiaEditor
{
    /// <summary>
    /// Summary description for QuickCode.
    /// </summary>
    public class QuickCode : System.Windows.Forms.Form
    {
        /// <summary>
        /// Supplies the connections: each handler that touches the database asks it for a fresh
        /// open connection and disposes it when done.
        /// </summary>
        private EditorAppObject _appObject;
        private System.Windows.Forms.Button butDelete;
        private System.Windows.Forms.Button butAdd;
        private System.Windows.Forms.Button butEdit;
        private System.Windows.Forms.Button butClose;
        private System.Windows.Forms.ListView lvQuickCodes;
        private System.Windows.Forms.ColumnHeader chName;
        private System.Windows.Forms.ColumnHeader chQuickCodeType;
        private System.Windows.Forms.ColumnHeader chDescription;
        /// <summary>
        /// Set only in the constructor; decides which button panel is visible and what a
        /// double-click on the list does.
        /// </summary>
        private bool m_bSelectionMode;
        /// <summary>
        /// IDs left out of both load queries through BuildWhereClauseForLoadingCodes; filled from
        /// the caller's sequence in the constructor.
        /// </summary>
        private List<System.Guid> m_lsQCExclusions;
        private System.Windows.Forms.Button btnCancel;
        private Button btnOK;
        private Panel panelAddEditDelete;
        private Panel panelOKCancel;
        private System.ComponentModel.Container components;

        /// <summary>
        /// Designer layout. butClose has DialogResult OK, so clicking it closes a modal form even
        /// though its handler is empty. Both panels are added here and the constructor hides one of
        /// them. The list allows one selected row and selects whole rows.
        /// </summary>
        private void InitializeComponent()
        {
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(QuickCode));
            this.butDelete = new System.Windows.Forms.Button();
            this.butAdd = new System.Windows.Forms.Button();
            this.butEdit = new System.Windows.Forms.Button();
            this.butClose = new System.Windows.Forms.Button();
            this.lvQuickCodes = new System.Windows.Forms.ListView();
            this.chName = new System.Windows.Forms.ColumnHeader();
            this.chQuickCodeType = new System.Windows.Forms.ColumnHeader();
            this.chDescription = new System.Windows.Forms.ColumnHeader();
            this.btnOK = new System.Windows.Forms.Button();
            this.btnCancel = new System.Windows.Forms.Button();
            this.panelAddEditDelete = new System.Windows.Forms.Panel();
            this.panelOKCancel = new System.Windows.Forms.Panel();
            this.panelAddEditDelete.SuspendLayout();
            this.panelOKCancel.SuspendLayout();
            this.SuspendLayout();
            // butDelete
            // 
            resources.ApplyResources(this.butDelete, "butDelete");
            this.butDelete.Name = "butDelete";
            this.butDelete.Click += new System.EventHandler(this.butDelete_Click);
            // 
            // butAdd
            // 
            resources.ApplyResources(this.butAdd, "butAdd");
            this.butAdd.Name = "butAdd";
            this.butAdd.Click += new System.EventHandler(this.butAdd_Click);
            // 
            // butEdit
            // 
            resources.ApplyResources(this.butEdit, "butEdit");
            this.butEdit.Name = "butEdit";
            this.butEdit.Click += new System.EventHandler(this.butEdit_Click);
            // 
            // butClose
            // 
            resources.ApplyResources(this.butClose, "butClose");
            this.butClose.DialogResult = System.Windows.Forms.DialogResult.OK;
            this.butClose.Name = "butClose";
            this.butClose.Click += new System.EventHandler(this.butClose_Click);
            // 
            // lvQuickCodes
            // 
            this.lvQuickCodes.Columns.AddRange(new System.Windows.Forms.ColumnHeader[] {
            this.chName,
            this.chQuickCodeType,
            this.chDescription});
            resources.ApplyResources(this.lvQuickCodes, "lvQuickCodes");
            this.lvQuickCodes.FullRowSelect = true;
            this.lvQuickCodes.HideSelection = false;
            this.lvQuickCodes.MultiSelect = false;
            this.lvQuickCodes.Name = "lvQuickCodes";
            this.lvQuickCodes.UseCompatibleStateImageBehavior = false;
            this.lvQuickCodes.View = System.Windows.Forms.View.Details;
            this.lvQuickCodes.SelectedIndexChanged += new System.EventHandler(this.lvQuickCodes_SelectedIndexChanged);
            this.lvQuickCodes.MouseDoubleClick += new System.Windows.Forms.MouseEventHandler(this.lvQuickCodes_MouseDoubleClick);
            // 
            // chName
            // 
            resources.ApplyResources(this.chName, "chName");
            // 
            // chQuickCodeType
            // 
            resources.ApplyResources(this.chQuickCodeType, "chQuickCodeType");
            // 
            // chDescription
            // 
            resources.ApplyResources(this.chDescription, "chDescription");
            // 
            // btnOK
            // 
            resources.ApplyResources(this.btnOK, "btnOK");
            this.btnOK.Name = "btnOK";
            this.btnOK.UseVisualStyleBackColor = true;
            this.btnOK.Click += new System.EventHandler(this.btnOK_Click);
            // 
            // btnCancel
            // 
            resources.ApplyResources(this.btnCancel, "btnCancel");
            this.btnCancel.Name = "btnCancel";
            this.btnCancel.UseVisualStyleBackColor = true;
            this.btnCancel.Click += new System.EventHandler(this.btnCancel_Click);
            // 
            // panelAddEditDelete
            // 
            this.panelAddEditDelete.Controls.Add(this.butClose);
            this.panelAddEditDelete.Controls.Add(this.butEdit);
            this.panelAddEditDelete.Controls.Add(this.butAdd);
            this.panelAddEditDelete.Controls.Add(this.butDelete);
            resources.ApplyResources(this.panelAddEditDelete, "panelAddEditDelete");
            this.panelAddEditDelete.Name = "panelAddEditDelete";
            // 
            // panelOKCancel
            // 
            this.panelOKCancel.Controls.Add(this.btnCancel);
            this.panelOKCancel.Controls.Add(this.btnOK);
            resources.ApplyResources(this.panelOKCancel, "panelOKCancel");
            this.panelOKCancel.Name = "panelOKCancel";
            // 
            // QuickCode
            // 
            resources.ApplyResources(this, "$this");
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.Controls.Add(this.lvQuickCodes);
            this.Controls.Add(this.panelAddEditDelete);
            this.Controls.Add(this.panelOKCancel);
            this.MaximizeBox = false;
            this.MinimizeBox = false;
            this.Name = "QuickCode";
            this.Load += new System.EventHandler(this.QuickCode_Load);
            this.panelAddEditDelete.ResumeLayout(false);
            this.panelOKCancel.ResumeLayout(false);
            this.ResumeLayout(false);

        }

        /// <summary>
        /// Assigned only in ValidSelection, so it holds a value only after OK succeeds in selection
        /// mode.
        /// </summary>
        public clsQuickCode SelectedQuickCode { get; private set; }

        private void QuickCode_Load(object sender, EventArgs e)
        {
        }

        /// <summary>
        /// Show the QuickCodeAddWindow and populate the ListView with the new quick code.
        /// </summary>
        private void butAdd_Click(object sender, EventArgs e)
        {
            // The same connection stays open across the dialog, the insert and the reload.
            using (SqlConnection pplusConn = _appObject.GetOpenBrandPPConnection())
            {
                // AddCode returns false when the dialog is cancelled, so the list is reloaded only
                // after a row was written.
                if (AddCode(pplusConn))
                    LoadCodes(pplusConn); //Refresh the ListView
            }
        }

        private void butEdit_Click(object sender, EventArgs e)
        {
            EditSelectedLine();
        }

        private void butDelete_Click(object sender, EventArgs e)
        {
            // Does nothing when no row is selected.
            if (lvQuickCodes.SelectedItems.Count > 0)
            {
                clsQuickCode oQC = (clsQuickCode)lvQuickCodes.SelectedItems[0].Tag;
                using (SqlConnection pplusConn = _appObject.GetOpenBrandPPConnection())
                {
                    // Yes/No confirmation with the code's name put into the message.
                    if (ZALDETIABox.Show(string.Format(Strings.AreYouSureYouWantToDelete, oQC.Name), Text, MessageBoxButtons.YesNo) == 
                        DialogResult.Yes)
                    {
                        // The type stored in the item's Tag picks the table: FullyConfigured rows
                        // are deleted from FullyConfiguredQuickCodes and all others from
                        // QuickCode.
                        DeleteQuickCode(oQC.ID, (oQC.QuickCodeType == QuickCodeTypes.FullyConfigured), pplusConn);
                    }
                    // Reloads whether the answer was Yes or No, which also clears the selection
                    // and disables Edit and Delete.
                    LoadCodes(pplusConn);
                }
            }
        }

        /// <summary>
        /// Intentionally empty; the form closes because of the DialogResult set on butClose in
        /// InitializeComponent.
        /// </summary>
        private void butClose_Click(object sender, EventArgs e)
        {
        }

        // Action for list selection event
        private void lvQuickCodes_SelectedIndexChanged(object sender, System.EventArgs e)
        {
            // Edit and Delete are usable only while a row is selected.
            if (this.lvQuickCodes.SelectedItems.Count > 0)
            {
                this.butDelete.Enabled = true;
                this.butEdit.Enabled = true;
            }
            else
            {
                this.butDelete.Enabled = false;
                this.butEdit.Enabled = false;
            }
        }

        private void lvQuickCodes_MouseDoubleClick(object sender, System.Windows.Forms.MouseEventArgs e)
        {
            // In selection mode a double-click acts like OK; otherwise it opens the selected row
            // for editing.
            if (m_bSelectionMode)
                btnOK_Click(sender, new EventArgs());
            else
                EditSelectedLine();
        }

        /// <summary>
        /// Management-mode constructor with no exclusions.
        /// </summary>
        public QuickCode(EditorAppObject appObject, Icon FormIcon)
            :this(appObject, new List<System.Guid>(), false, FormIcon)
        {
        }

        /// <summary>
        /// Constructor
        /// </summary>
        public QuickCode(EditorAppObject appObject, IEnumerable<System.Guid> QCExclusions, bool SelectionMode, Icon FormIcon)
        {
            // InitializeComponent must run first, because the lines below use the panels it
            // creates.
            InitializeComponent();
            Icon = FormIcon;
            _appObject = appObject;
            m_bSelectionMode = SelectionMode;
            // The exclusions are copied into the form's own list, so later changes to the caller's
            // collection do not change the filter.
            m_lsQCExclusions = new List<System.Guid>();
            m_lsQCExclusions.AddRange(QCExclusions);

            // Only one of the two button panels is ever visible.
            if (m_bSelectionMode)
                panelAddEditDelete.Visible = false;
            else
                panelOKCancel.Visible = false;


            // The list is loaded during construction, so the database must be reachable before the
            // form is shown; the connection is disposed right after loading.
            using (SqlConnection pplusConn = _appObject.GetOpenBrandPPConnection())
            {
                LoadCodes(pplusConn);
            }
        }

        protected override void Dispose( bool disposing )
        {
            if( disposing )
            {
                if(components != null)
                {
                    components.Dispose();
                }
            }
            base.Dispose( disposing );
        }

#region Methods

        /// <summary>
        /// Rebuilds the list from scratch. Rows from QuickCode come first, sorted by code, and
        /// fully configured rows are then appended sorted by QuickCode. The list is therefore two
        /// sorted blocks, not one sorted list.
        /// </summary>
        private void LoadCodes(SqlConnection pplusConn)
        {
            string sSQL = "select * from quickcode" + BuildWhereClauseForLoadingCodes() + " order by code";
            DataSet ds;
            using (SqlCommand cmd = new SqlCommand(sSQL, pplusConn))
            {
                cmd.CommandType = CommandType.Text;

                SqlDataAdapter sda = new SqlDataAdapter(cmd);
                ds = new DataSet();
                // The adapter reads through the already open connection that was passed in.
                sda.Fill(ds, "QuickCode");
            }

            //Clear the ListView
            lvQuickCodes.Items.Clear();

            // With zero rows the loop is skipped, and the fully configured codes are still loaded
            // below.
            if (ds.Tables[0].Rows.Count > 0)
            {
                foreach (DataRow dr in ds.Tables[0].Rows)
                {
                    clsQuickCode oQC = new clsQuickCode();

                    oQC.ID = (System.Guid)dr["ID"];
                    oQC.Name = (string)dr["Code"];
                    // A null Description leaves the object's default value.
                    if (dr["Description"] != DBNull.Value)
                        oQC.Description = (string)dr["Description"];
                    // The type is not read from the row: every row of this table is treated as a
                    // single windowset code.
                    oQC.QuickCodeType = QuickCodeTypes.SingleWindowset;
                    AddCodeToList(oQC);
                }
                //Unselect items after all items have been loaded.
                this.lvQuickCodes.SelectedItems.Clear();
            }

            // Appended after the rows above. Edit and Delete are disabled because the rebuilt list
            // has no selection.
            LoadFullyConfiguredCodes(pplusConn);
            butDelete.Enabled = false;
            butEdit.Enabled = false;
        }


        /// <summary>
        /// Example: exclusions {A, B} give " WHERE [ID] NOT IN ('A', 'B')". With no exclusions it
        /// returns an empty string, so the queries are not filtered. The leading space lets the
        /// result be appended directly after a table name.
        /// </summary>
        private string BuildWhereClauseForLoadingCodes()
        {
            StringBuilder ret = new StringBuilder();

            foreach (System.Guid guid in m_lsQCExclusions)
            {
                // The first ID opens the clause and each later ID is added with a comma.
                ret.Append(ret.Length.Equals(0) ? " WHERE [ID] NOT IN ('" + guid.ToString() + "'" : ", '" + guid.ToString() + "'");
            }
            // The closing parenthesis is added only when at least one ID opened the clause.
            if (ret.Length > 0)
                ret.Append(")");
            return ret.ToString();
        }

        /// <summary>
        /// Loads only rows with QuickCodeType = 1 and reuses the exclusion clause. With no
        /// exclusions the filter is " where QuickCodeType = 1"; with one ID A it is " WHERE [ID]
        /// NOT IN ('A') AND QuickCodeType = 1".
        /// </summary>
        private void LoadFullyConfiguredCodes(SqlConnection pplusConn)
        {
            string sLimSQL = "select ID, QuickCode, Description from FullyConfiguredQuickCodes",
                sWhereClause = BuildWhereClauseForLoadingCodes(),
                sSQL;
            clsQuickCode Quickcode;
            // A WHERE clause can appear only once, so the type filter is joined with AND when the
            // exclusion clause already exists.
            sWhereClause += (sWhereClause.Length > 0 ? " AND QuickCodeType = 1" : " where QuickCodeType = 1");
            sSQL = sLimSQL + sWhereClause + " order by QuickCode";

            using (SqlCommand cmd = new SqlCommand(sSQL, pplusConn))
            {
                cmd.CommandType = CommandType.Text;

                using (SqlDataReader dr = cmd.ExecuteReader())
                {
                    while (dr.Read())
                    {
                        Quickcode = new clsQuickCode();
                        Quickcode.ID = (System.Guid)dr["ID"];
                        Quickcode.Name = (string)dr["QuickCode"];
                        if (dr["Description"] != DBNull.Value)
                            Quickcode.Description = (string)dr["Description"];
                        Quickcode.QuickCodeType = QuickCodeTypes.FullyConfigured;
                        AddCodeToList(Quickcode);
                    }
                    dr.Close();
                }
            }
            // Clears any selection left after appending, so the Edit and Delete states set below
            // match the list.
            lvQuickCodes.SelectedItems.Clear();
            butDelete.Enabled = false;
            butEdit.Enabled = false;
        }

        /// <summary>
        /// Deletes quickcode
        /// </summary>
        /// <param name="ID">The Quickcode ID</param>
        private void DeleteQuickCode(System.Guid ID, Boolean IsFullyConfigured, SqlConnection pplusConn)
        {
            // The flag picks the table. The affected row count is ignored, so an unknown ID
            // deletes nothing and raises no error.
            string sSQL;
            if (IsFullyConfigured)
                sSQL = "delete from FullyConfiguredQuickCodes where ID = '" + ID.ToString() + "'";
            else
                sSQL = "delete from QuickCode where ID = '" + ID.ToString() + "'";

            using (SqlCommand cmd = new SqlCommand(sSQL, pplusConn))
            {
                cmd.ExecuteNonQuery();
            }
        }

        /// <summary>
        /// Reads one QuickCode row, fills the AddQuickCode dialog in edit mode (second argument
        /// true) and, on OK, either updates the row in place or moves the code to the fully
        /// configured table. Returns true only on OK, so the caller reloads only then.
        /// </summary>
        private bool EditQuickCode(System.Guid ID, SqlConnection pplusConn)
        {
            AddQuickCode f;
            string sCode = string.Empty;
            int iWSID = 0;
            int iNumberWide = 0;
            bool bStopAtLayout = false;
            string sProductPicture = string.Empty;
            string sDescription = string.Empty;
            bool bRetValue = false;

            string sSQL1 = "Select * from quickcode where id = '" + ID.ToString() + "'";
            using (SqlCommand cmd = new SqlCommand(sSQL1, pplusConn))
            {
                using (SqlDataReader dr = cmd.ExecuteReader())
                {
                    // If no row matches the ID, the defaults above stay in place and the dialog
                    // opens with an empty code and zero values.
                    if (dr.Read())
                    {
                        sCode = (string)dr["Code"];
                        iWSID = (int)dr["WindowSetID"];
                        iNumberWide = (int)dr["NumberWide"];
                        // Read with Convert.ToBoolean because the value is written through a
                        // TinyInt parameter, so a stored 1 reads back as true.
                        bStopAtLayout = Convert.ToBoolean(dr["StopAtLayout"]);

                        if (dr["ProductTreeImageLocation"] != DBNull.Value)
                            sProductPicture = (string)dr["ProductTreeImageLocation"];
                        if (dr["Description"] != System.DBNull.Value)
                            sDescription = dr["Description"].ToString();

                        dr.Close();
                    }
                }
            }

            f = new AddQuickCode(_appObject, true, this.Icon);
            f.Code = sCode;
            f.ProductTreeImage = sProductPicture;
            f.WSID = iWSID;
            f.NumberWide = iNumberWide;
            f.StopAtLayout = bStopAtLayout;
            f.Description = sDescription;
            
            if (f.ShowDialog(this) == DialogResult.OK)
            {
                bRetValue = true;
                // The user changed the type. The old row is deleted and a new row is inserted in
                // the other table under a new Guid, so the code's ID changes.
                if (f.QuickCodeType == QuickCodeTypes.FullyConfigured)
                {
                    //Switching from single window set codes to fully configured codes
                    DeleteQuickCode(ID, false, pplusConn);
                    AddFullyConfiguredQuickCode(f.Code, f.ProductTreeImage, f.Description, f.UnitXML, f.Drawing, pplusConn);
                }
                else //standard quickcode
                {
                    // Same type: the existing row is updated under its current ID.
                    UpdateNormalQuickCode(f.Code, f.ProductTreeImage, f.WSID, f.NumberWide, f.StopAtLayout, f.Description, ID, pplusConn);
                }
            }
            // Disposed only after all its properties have been read.
            f.Dispose();
            return bRetValue;
        }

        /// <summary>
        /// Counterpart of EditQuickCode for the FullyConfiguredQuickCodes table. The dialog opens
        /// with the type preset to FullyConfigured, and the row is updated in place unless the user
        /// picks another type.
        /// </summary>
        private bool EditFullyConfiguredQuickCode(System.Guid ID, SqlConnection pplusConn)
        {
            bool bRetValue = false;
            AddQuickCode f;
            string sCode = string.Empty;
            string sXML = string.Empty;
            string sDescription = string.Empty;
            Image oDrawing = null;
            string sProductPicture = string.Empty;

            string sSQL = "Select * from FullyConfiguredQuickCodes where id = '" + ID.ToString() + "'";
            using (SqlCommand cmd = new SqlCommand(sSQL, pplusConn))
            {
                using (SqlDataReader dr = cmd.ExecuteReader())
                {
                    if (dr.Read())
                    {
                        sCode = dr["QuickCode"].ToString();
                        // The XMLComp bytes are turned back into the XML string with
                        // TormeVex.Zip.UnZipData.
                        sXML = TormeVex.Zip.UnZipData((byte[])dr["XMLComp"]);

                        if (dr["ProductTreeImageLocation"] != DBNull.Value)
                            sProductPicture = dr["ProductTreeImageLocation"].ToString();

                        if (dr["Description"] != DBNull.Value)
                            sDescription = dr["Description"].ToString();

                        // The drawing column is optional; when it is null, oDrawing stays null and
                        // the dialog gets no image.
                        if (dr["Drawing"] != System.DBNull.Value)
                        {
                            byte[] ImageZippedData = TormeVex.Zip.UnZipDataByte((byte[])dr["Drawing"]);
                            // The stream is not disposed here, because Image.FromStream needs its
                            // stream to stay open for as long as the image is used.
                            MemoryStream memStrm = new MemoryStream();
                            memStrm.Write(ImageZippedData, 0, ImageZippedData.Length);
                            oDrawing = Image.FromStream(memStrm);
                        }
                        dr.Close();
                    }
                }

                f = new AddQuickCode(_appObject, true, Icon);
                f.Code = sCode;
                f.ProductTreeImage = sProductPicture;
                f.UnitXML = sXML;
                f.QuickCodeType = QuickCodeTypes.FullyConfigured;
                f.Description = sDescription;
                f.Drawing = oDrawing;
                if (f.ShowDialog() == DialogResult.OK)
                {
                    bRetValue = true;
                    if (f.QuickCodeType == QuickCodeTypes.FullyConfigured)
                    {
                        UpdateFullyConfiguredQuickCode(f.Drawing, f.Code, f.ProductTreeImage, f.Description, ID, f.UnitXML, pplusConn);
                    }
                    else		//Switching from Fully Configured Quick Codes to Single Window Set Codes
                    {
                        // Switching to a single windowset code: delete from this table, then
                        // insert into QuickCode under a new Guid.
                        DeleteQuickCode(ID, true, pplusConn);
                        AddNormalQuickCode(f.Code, f.ProductTreeImage, f.WSID, f.NumberWide, f.StopAtLayout, f.Description, pplusConn);
                    }
                }
            }
            f.Dispose();

            return bRetValue;
        }

        /// <summary>
        /// Drawing must not be null, because Save is called on it before anything else. The image
        /// is written as PNG bytes, which go through TormeVex.Zip.ZipData before being stored.
        /// </summary>
        private void UpdateFullyConfiguredQuickCode(Image Drawing, string Code, string ProductTreeImage, string Description, System.Guid ID, 
            string UnitXML, SqlConnection pplusConn)
        {
            MemoryStream MemStrm = new MemoryStream();
            Drawing.Save(MemStrm, System.Drawing.Imaging.ImageFormat.Png);
            
            // Only the ID is put into the text; every user-entered value goes in through a
            // parameter.
            string sSQL = "UPDATE FullyConfiguredQuickCodes " +
                                "SET QuickCode = @Code, " +
                                    "ProductTreeImageLocation = @ProductTreeImage, " +
                                    "Description = @Description, " +
                                    "XMLComp = @CompressedXML, " +
                                    "Drawing = @CompressedDrawing " +
                                "WHERE ID = '" + ID.ToString() + "'";
            using (SqlCommand cmd = new SqlCommand(sSQL, pplusConn))
            {
                // Null strings are stored as empty strings.
                cmd.Parameters.AddWithValue("@Code", (object)Code ?? string.Empty);
                cmd.Parameters.AddWithValue("@ProductTreeImage", (object)ProductTreeImage ?? string.Empty);
                cmd.Parameters.AddWithValue("@Description", (object)Description ?? string.Empty);
                // The binary parameters are given the Image type explicitly instead of having
                // AddWithValue infer it.
                cmd.Parameters.Add("@CompressedXML", SqlDbType.Image);
                cmd.Parameters["@CompressedXML"].Value = TormeVex.Zip.ZipData(UnitXML);
                cmd.Parameters.Add("@CompressedDrawing", SqlDbType.Image);
                cmd.Parameters["@CompressedDrawing"].Value = TormeVex.Zip.ZipData(MemStrm.ToArray());
                cmd.ExecuteNonQuery();
            }

        }

        /// <summary>
        /// Updates a QuickCode row. WindowSetID and NumberWide are written into the SQL as integer
        /// text, and StopAtLayout is sent through a TinyInt parameter.
        /// </summary>
        private void UpdateNormalQuickCode(string Code, string ProductTreeImage, int WSID, int NumberWide, bool StopAtLayout, string Description, 
            System.Guid ID, SqlConnection pplusConn)
        {
            string sSQL = "UPDATE QuickCode " + 
                                "SET Code = @Code, ProductTreeImageLocation = @ProductTreeImage, " +
                                    "WindowSetID = " + WSID.ToString() + ", NumberWide = " + NumberWide.ToString() + ", " +
                                    "StopAtLayout = @StopAtLayout, Description = @Description " +
                                "WHERE ID = '" + ID.ToString() + "'";
            using (SqlCommand cmd = new SqlCommand(sSQL, pplusConn))
            {
                cmd.Parameters.AddWithValue("@Code", (object)Code ?? string.Empty);
                cmd.Parameters.AddWithValue("@ProductTreeImage", (object)ProductTreeImage ?? string.Empty);
                cmd.Parameters.AddWithValue("@Description", (object)Description ?? string.Empty);
                cmd.Parameters.Add("@StopAtLayout", SqlDbType.TinyInt);
                cmd.Parameters["@StopAtLayout"].Value = StopAtLayout;
                cmd.ExecuteNonQuery();
            }
        }

        /// <summary>
        /// Adds quickcode
        /// </summary>
        /// <returns></returns>
        private bool AddCode(SqlConnection pplusConn)
        {
            // Opens AddQuickCode in add mode (second argument false). On OK it inserts into the
            // table that matches the chosen type. Returns whether an insert was made.
            AddQuickCode f;
            bool bRetValue = false;

            f = new AddQuickCode(_appObject, false, this.Icon);
            if (f.ShowDialog(this) == DialogResult.OK)
            {
                bRetValue = true;
                if (f.QuickCodeType == QuickCodeTypes.FullyConfigured)
                    AddFullyConfiguredQuickCode(f.Code, f.ProductTreeImage, f.Description, f.UnitXML, f.Drawing, pplusConn);
                else
                    AddNormalQuickCode(f.Code, f.ProductTreeImage, f.WSID, f.NumberWide, f.StopAtLayout, f.Description, pplusConn);
            }
            f.Dispose();
            return bRetValue;
        }

        /// <summary>
        /// Each call inserts a row with a newly generated Guid. The literal QuickCodeType 1 is the
        /// value that LoadFullyConfiguredCodes filters on, so new rows appear in the list. Drawing
        /// must not be null, since it is saved to PNG before the insert.
        /// </summary>
        private void AddFullyConfiguredQuickCode(string Code, string ProductTreeImage, string Description, string LIMXML, Image Drawing, 
            SqlConnection pplusConn)
        {
            MemoryStream MemStrm = new MemoryStream();
            Drawing.Save(MemStrm, System.Drawing.Imaging.ImageFormat.Png);
            byte[] bArray = MemStrm.ToArray();
            string sSQL =   "INSERT INTO FullyConfiguredQuickCodes " +
                            "(ID, ProductTreeImageLocation, QuickCode, XMLComp, Description, QuickCodeType, Drawing) " +
                            "VALUES(" + "'" + Guid.NewGuid().ToString() + "', " +
                            "@ProductTreeImage, " +
                            "@Code, " +
                            "@CompressedXML, " +
                            "@Description, " +
                            "1, " +
                            "@CompressedDrawing)";

            using (SqlCommand cmd = new SqlCommand(sSQL, pplusConn))
            {
                cmd.Parameters.AddWithValue("@ProductTreeImage", (object)ProductTreeImage ?? string.Empty);
                cmd.Parameters.AddWithValue("@Code", (object)Code ?? string.Empty);
                cmd.Parameters.AddWithValue("@Description", (object)Description ?? string.Empty);
                cmd.Parameters.Add("@CompressedXML", SqlDbType.Image);
                cmd.Parameters["@CompressedXML"].Value = TormeVex.Zip.ZipData(LIMXML);
                cmd.Parameters.Add("@CompressedDrawing", SqlDbType.Image);
                cmd.Parameters["@CompressedDrawing"].Value = TormeVex.Zip.ZipData(bArray);
                cmd.ExecuteNonQuery();
            }            
        }

        /// <summary>
        /// Same insert pattern for the QuickCode table. This table stores the window set ID, the
        /// number wide and StopAtLayout instead of XML and a drawing.
        /// </summary>
        private void AddNormalQuickCode(string Code, string ProductTreeImage, int WSID, int NumberWide, bool StopAtLayout, string Description, 
            SqlConnection pplusConn)
        {
            string sSQL =   "INSERT INTO QuickCode " +
                            "(ID, ProductTreeImageLocation, Code, WindowSetID, NumberWide, StopAtLayout, Description) " +
                            "VALUES(" + "'" + Guid.NewGuid().ToString() + "', " +
                            "@ProductTreeImage, " +
                            "@Code, " +
                            WSID.ToString() + ", " +
                            NumberWide.ToString() + ", " +
                            "@StopAtLayout, " +
                            "@Description)";
            using (SqlCommand cmd = new SqlCommand(sSQL, pplusConn))
            {
                cmd.Parameters.AddWithValue("@ProductTreeImage", (object)ProductTreeImage ?? string.Empty);
                cmd.Parameters.AddWithValue("@Code", (object)Code ?? string.Empty);
                cmd.Parameters.AddWithValue("@Description", (object)Description ?? string.Empty);
                cmd.Parameters.Add("@StopAtLayout", SqlDbType.TinyInt);
                cmd.Parameters["@StopAtLayout"].Value = StopAtLayout;
                cmd.ExecuteNonQuery();
            }
        }

        /// <summary>
        /// Shared by the Edit button and by double-click in management mode. It dispatches on the
        /// type stored in the selected item's Tag.
        /// </summary>
        private void EditSelectedLine()
        {
            clsQuickCode SelQC;
            bool	bRefreshList = false;
            if (this.lvQuickCodes.SelectedItems.Count > 0)
            {
                SelQC = (clsQuickCode)lvQuickCodes.SelectedItems[0].Tag;

                // The connection stays open while the edit dialog is shown and is reused for the
                // refresh.
                using (SqlConnection pplusConn = _appObject.GetOpenBrandPPConnection())
                {
                    if (SelQC.QuickCodeType == QuickCodeTypes.FullyConfigured)
                        bRefreshList = EditFullyConfiguredQuickCode(SelQC.ID, pplusConn);
                    else
                        bRefreshList = EditQuickCode(SelQC.ID, pplusConn);

                    // Reloads only when the edit dialog was confirmed.
                    if (bRefreshList)
                        this.LoadCodes(pplusConn); //Refresh the ListView
                }
            }
        }

        /// <summary>
        /// Adds a row with three columns: the name, a label for the type and the description. The
        /// Tag holds the clsQuickCode object that delete, edit and OK read back.
        /// </summary>
        private void AddCodeToList(clsQuickCode oQC)
        {
            System.Windows.Forms.ListViewItem oLVI = new System.Windows.Forms.ListViewItem(oQC.Name);
            if (oQC.QuickCodeType == QuickCodeTypes.FullyConfigured)
                oLVI.SubItems.Add(Strings.ConfiguredQuickCode);
            else
                oLVI.SubItems.Add(Strings.SingleWindowset);
            oLVI.SubItems.Add(oQC.Description);
            oLVI.Tag = oQC;
            lvQuickCodes.Items.Add(oLVI);
        }

        /// <summary>
        /// With a selected row it stores that row's object in SelectedQuickCode and returns true.
        /// Otherwise it shows a message and returns false, which leaves the form open.
        /// </summary>
        private bool ValidSelection()
        {
            Boolean bRet = false;
            if (lvQuickCodes.SelectedItems != null && lvQuickCodes.SelectedItems.Count > 0)
            {
                bRet = true;
                SelectedQuickCode = (clsQuickCode)lvQuickCodes.SelectedItems[0].Tag;
            }
            if (!bRet)
                MessageBox.Show(this, Strings.MakeASelectionOrCancel, Strings.SelectionRequired);
            return bRet;
        }

#endregion

        private void btnCancel_Click(object sender, EventArgs e)
        {
            // Setting DialogResult on a modal form closes it.
            this.DialogResult = DialogResult.Cancel;
        }

        private void btnOK_Click(object sender, EventArgs e)
        {
            // OK closes the form only when a row is selected; otherwise ValidSelection has already
            // shown its message.
            if (ValidSelection())
                this.DialogResult = DialogResult.OK;
        }


    }
}
