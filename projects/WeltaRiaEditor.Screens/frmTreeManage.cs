/*
 * Shows a database-backed product tree in a TreeView and lets the user add, edit, delete and
 * reorder its nodes, and manage the named tags stored as a serialized string on every node. Each
 * change writes straight to the Tree table, then calls LoadTree to rebuild the whole control from
 * the database. BuildProductTree and AddChildren recurse through stored procedures to build the
 * control. Double-clicking a node fills the tag list and sets m_oSelectedNode, which tag editing
 * then relies on. Drag and drop runs ItemDrag, DragOver and DragDrop in order, sharing currentNode
 * and dropNode.
 */
using System;
using System.Collections;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;
using System.Data.SqlClient;
using System.Data;
using System.IO;

using TormeVex.ProductGroups;
using WeltaRiaEditor.configuratorInterfaces.Data;
using WeltaRiaEditor.configuratorInterfaces.ObjectModel;

namespace WeltaRiaEditor
{
	/// <summary>
	/// Summary description for frmTreeManage.
	/// </summary>
	public class frmTreeManage : System.Windows.Forms.Form
	{
        /// <summary>
        /// Application object that supplies the icon, the tag limit, the data access layer and
        /// every open connection used by the form.
        /// </summary>
        private EditorAppObject m_AO;

        private TreeView treeView1;
        private Button butNew;
        private Button butEdit;
        private Button butDone;
        private Button butNewRoot;
        private Button butDelete;
        private Panel panel1;
        private Splitter splitter2;
        private Panel panel2;
        private Panel panel3;
        private ListView listView1;
        private ColumnHeader columnHeader1;
        private ColumnHeader columnHeader2;
        private ColumnHeader columnHeader3;
        private Button btnAddTag;
        private Button btnEditTag;
        private Button btnDeleteTag;
        private Label lblTreeView;

        /// <summary>
        /// Also set by the New, Edit and Delete buttons to the selected node, so its meaning
        /// depends on which handler ran last.
        /// </summary>
        private TreeNode currentNode; // node being dragged

        private TreeNode dropNode;  // node being dragged over

        /// <summary>
        /// Node whose tags are shown in the list view; set only by double-click and cleared when
        /// the list view is reset to its placeholder.
        /// </summary>
        private TreeNode m_oSelectedNode = null;

        /// <summary>
        ///  TagList variable to store the list/tree of the Tags
        /// </summary>
        private TormeVex.ConfiguratorAndEditor.TreeTagList m_alTreeTags = null;

        /// <summary>
        /// This variable stores the maximum number of tags that we have in the tree
        /// </summary>
        private int m_nMaxTreeTags;
        private Label lblTagView;
        private System.ComponentModel.Container components = null;

        /// <summary>
        /// Each SqlConnection this form uses lives only inside a using block, so it is closed again
        /// as soon as the work finishes.
        /// </summary>
        public frmTreeManage(EditorAppObject AO)
		{
			InitializeComponent();

			this.m_AO = AO;
			if (m_AO.AppIcon != null) 
			{
				this.Icon = m_AO.AppIcon;
			}

            // Upper bound that AddTag checks against the count in m_alTreeTags.
            m_nMaxTreeTags = m_AO.Config.MaxTreeTags;

			currentNode = null;
            m_oSelectedNode = null;
            m_alTreeTags = new TormeVex.ConfiguratorAndEditor.TreeTagList();

            // The tree is filled before the form is shown, so a failing connection or procedure
            // surfaces as an exception from the constructor.
            using (SqlConnection pplus = m_AO.GetOpenBrandPPConnection())
            {
                LoadTree(pplus);
            }
		}

		/// <summary>
		/// Clean up any resources being used.
		/// </summary>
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

		#region Windows Form Designer generated code
		/// <summary>
		/// Required method for Designer support - do not modify
		/// the contents of this method with the code editor.
		/// </summary>
		private void InitializeComponent()
		{
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(frmTreeManage));
            this.treeView1 = new System.Windows.Forms.TreeView();
            this.butNew = new System.Windows.Forms.Button();
            this.butEdit = new System.Windows.Forms.Button();
            this.butDone = new System.Windows.Forms.Button();
            this.butNewRoot = new System.Windows.Forms.Button();
            this.butDelete = new System.Windows.Forms.Button();
            this.panel1 = new System.Windows.Forms.Panel();
            this.lblTreeView = new System.Windows.Forms.Label();
            this.panel2 = new System.Windows.Forms.Panel();
            this.splitter2 = new System.Windows.Forms.Splitter();
            this.panel3 = new System.Windows.Forms.Panel();
            this.listView1 = new System.Windows.Forms.ListView();
            this.columnHeader1 = new System.Windows.Forms.ColumnHeader();
            this.columnHeader2 = new System.Windows.Forms.ColumnHeader();
            this.columnHeader3 = new System.Windows.Forms.ColumnHeader();
            this.btnDeleteTag = new System.Windows.Forms.Button();
            this.btnEditTag = new System.Windows.Forms.Button();
            this.btnAddTag = new System.Windows.Forms.Button();
            this.lblTagView = new System.Windows.Forms.Label();
            this.panel1.SuspendLayout();
            this.panel2.SuspendLayout();
            this.panel3.SuspendLayout();
            this.SuspendLayout();
            // 
            // treeView1
            // 
            this.treeView1.AllowDrop = true;
            resources.ApplyResources(this.treeView1, "treeView1");
            this.treeView1.Name = "treeView1";
            this.treeView1.ItemDrag += new System.Windows.Forms.ItemDragEventHandler(this.treeView1_ItemDrag);
            this.treeView1.DragDrop += new System.Windows.Forms.DragEventHandler(this.treeView1_DragDrop);
            this.treeView1.DragEnter += new System.Windows.Forms.DragEventHandler(this.treeView1_DragEnter);
            this.treeView1.DragOver += new System.Windows.Forms.DragEventHandler(this.treeView1_DragOver);
            this.treeView1.DoubleClick += new System.EventHandler(this.treeView1_DoubleClick);
            this.treeView1.MouseUp += new System.Windows.Forms.MouseEventHandler(this.treeView1_MouseUp);
            // 
            // butNew
            // 
            resources.ApplyResources(this.butNew, "butNew");
            this.butNew.Name = "butNew";
            this.butNew.Click += new System.EventHandler(this.butNew_Click);
            // 
            // butEdit
            // 
            resources.ApplyResources(this.butEdit, "butEdit");
            this.butEdit.Name = "butEdit";
            this.butEdit.Click += new System.EventHandler(this.butEdit_Click);
            // 
            // butDone
            // 
            resources.ApplyResources(this.butDone, "butDone");
            this.butDone.Name = "butDone";
            this.butDone.Click += new System.EventHandler(this.butDone_Click);
            // 
            // butNewRoot
            // 
            resources.ApplyResources(this.butNewRoot, "butNewRoot");
            this.butNewRoot.Name = "butNewRoot";
            this.butNewRoot.Click += new System.EventHandler(this.butNewRoot_Click);
            // 
            // butDelete
            // 
            resources.ApplyResources(this.butDelete, "butDelete");
            this.butDelete.Name = "butDelete";
            this.butDelete.Click += new System.EventHandler(this.butDelete_Click);
            // 
            // panel1
            // 
            this.panel1.BackColor = System.Drawing.SystemColors.Control;
            this.panel1.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle;
            this.panel1.Controls.Add(this.lblTreeView);
            this.panel1.Controls.Add(this.treeView1);
            this.panel1.Controls.Add(this.butEdit);
            this.panel1.Controls.Add(this.butNewRoot);
            this.panel1.Controls.Add(this.butNew);
            this.panel1.Controls.Add(this.butDelete);
            resources.ApplyResources(this.panel1, "panel1");
            this.panel1.Name = "panel1";
            // 
            // lblTreeView
            // 
            resources.ApplyResources(this.lblTreeView, "lblTreeView");
            this.lblTreeView.BackColor = System.Drawing.Color.MidnightBlue;
            this.lblTreeView.ForeColor = System.Drawing.Color.White;
            this.lblTreeView.Name = "lblTreeView";
            // 
            // panel2
            // 
            resources.ApplyResources(this.panel2, "panel2");
            this.panel2.BackColor = System.Drawing.SystemColors.Control;
            this.panel2.Controls.Add(this.splitter2);
            this.panel2.Controls.Add(this.panel3);
            this.panel2.Controls.Add(this.panel1);
            this.panel2.Name = "panel2";
            // 
            // splitter2
            // 
            resources.ApplyResources(this.splitter2, "splitter2");
            this.splitter2.Name = "splitter2";
            this.splitter2.TabStop = false;
            // 
            // panel3
            // 
            this.panel3.BackColor = System.Drawing.SystemColors.Control;
            this.panel3.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle;
            this.panel3.Controls.Add(this.listView1);
            this.panel3.Controls.Add(this.btnDeleteTag);
            this.panel3.Controls.Add(this.btnEditTag);
            this.panel3.Controls.Add(this.btnAddTag);
            this.panel3.Controls.Add(this.lblTagView);
            resources.ApplyResources(this.panel3, "panel3");
            this.panel3.Name = "panel3";
            // 
            // listView1
            // 
            resources.ApplyResources(this.listView1, "listView1");
            this.listView1.Columns.AddRange(new System.Windows.Forms.ColumnHeader[] {
            this.columnHeader1,
            this.columnHeader2,
            this.columnHeader3});
            this.listView1.FullRowSelect = true;
            this.listView1.Items.AddRange(new System.Windows.Forms.ListViewItem[] {
            ((System.Windows.Forms.ListViewItem)(resources.GetObject("listView1.Items")))});
            this.listView1.Name = "listView1";
            this.listView1.UseCompatibleStateImageBehavior = false;
            this.listView1.View = System.Windows.Forms.View.Details;
            // 
            // columnHeader1
            // 
            resources.ApplyResources(this.columnHeader1, "columnHeader1");
            // 
            // columnHeader2
            // 
            resources.ApplyResources(this.columnHeader2, "columnHeader2");
            // 
            // columnHeader3
            // 
            resources.ApplyResources(this.columnHeader3, "columnHeader3");
            // 
            // btnDeleteTag
            // 
            resources.ApplyResources(this.btnDeleteTag, "btnDeleteTag");
            this.btnDeleteTag.Name = "btnDeleteTag";
            this.btnDeleteTag.Click += new System.EventHandler(this.btnDeleteTag_Click);
            // 
            // btnEditTag
            // 
            resources.ApplyResources(this.btnEditTag, "btnEditTag");
            this.btnEditTag.Name = "btnEditTag";
            this.btnEditTag.Click += new System.EventHandler(this.btnEditTag_Click);
            // 
            // btnAddTag
            // 
            resources.ApplyResources(this.btnAddTag, "btnAddTag");
            this.btnAddTag.Name = "btnAddTag";
            this.btnAddTag.Click += new System.EventHandler(this.btnAddTag_Click);
            // 
            // lblTagView
            // 
            resources.ApplyResources(this.lblTagView, "lblTagView");
            this.lblTagView.BackColor = System.Drawing.Color.Gold;
            this.lblTagView.ForeColor = System.Drawing.Color.White;
            this.lblTagView.Name = "lblTagView";
            // 
            // frmTreeManage
            // 
            resources.ApplyResources(this, "$this");
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.Controls.Add(this.panel2);
            this.Controls.Add(this.butDone);
            this.MinimizeBox = false;
            this.Name = "frmTreeManage";
            this.ShowInTaskbar = false;
            this.panel1.ResumeLayout(false);
            this.panel2.ResumeLayout(false);
            this.panel3.ResumeLayout(false);
            this.ResumeLayout(false);

        }
        #endregion

        /// <summary>
        /// Fills the three columns with each tag's Name, Value and DefaultValue, and keeps the
        /// TreeTag object on each item's Tag so edit and delete can retrieve it.
        /// </summary>
        private void InitializeListView(TormeVex.ConfiguratorAndEditor.TreeTagList alTags)
        {
            // A null or empty list shows a single placeholder row whose Tag is null. It also
            // clears m_oSelectedNode, so EditTag does nothing until a node is double-clicked
            // again.
            if (alTags == null || alTags.Count == 0)
            {
                m_oSelectedNode = null;
                listView1.Tag = null;
                listView1.Items.Clear();
                listView1.Items.Add("Please select a Tree Node...");
                return;
            }

            listView1.Items.Clear();

            listView1.BeginUpdate();

            // The whole list is kept on the control's Tag along with each item's own tag.
            listView1.Tag = alTags;

            for (int i = 0; i < alTags.Count; i++)
            {
                TormeVex.ConfiguratorAndEditor.TreeTag oTag = alTags[i];
                ListViewItem oListItem = new ListViewItem();
                
                
                oListItem.Tag = oTag;
                oListItem.Text = oTag.Name;
                oListItem.SubItems.Add(oTag.Value);
                oListItem.SubItems.Add(oTag.DefaultValue);

                listView1.Items.Add(oListItem);
            }

            listView1.EndUpdate();
        }

        /// <summary>
        /// Rebuilds the tree from scratch after every change. It also replaces m_alTreeTags, so the
        /// reference tag set always reflects the database as last read.
        /// </summary>
        private void LoadTree(SqlConnection pplusConn)
        {
            treeView1.Nodes.Clear();
            // Cleared here so BuildProductTree can take the reference set from the first root that
            // has tags.
            m_alTreeTags = new TormeVex.ConfiguratorAndEditor.TreeTagList();

            BuildProductTree(pplusConn);
            
            // New and Edit need a selected node, so they stay disabled on an empty tree; New Root
            // stays usable to create the first node.
            if (treeView1.Nodes.Count == 0)
            {
                butNew.Enabled = false;
                butEdit.Enabled = false;
            }
            else
            {
                butNew.Enabled = true;
                butEdit.Enabled = true;
            }
        }

        /// <summary>
        ///    Build the tree control.
        /// </summary>
        /// <param name="pplusConn"></param>
        /// <remarks>
        ///    Enhanced to add additional columns which are needed in our tree 
        /// structure. We are adding Tag column to this which serializes the tags 
        /// and Token node id that will be used for tokenmaps.
        /// </remarks>
        private void BuildProductTree(SqlConnection pplusConn)
		{
            DataSet oTagTreeDataSet;

            // The stored procedure returns the top-level rows; each one must carry Name, ID,
            // Parent, TreeOrder, Tag and TokenNodeID, or the indexers below throw.
            using (SqlCommand pCmd = new SqlCommand("GetTopLevelParents3", pplusConn))
            {
				pCmd.CommandType = CommandType.StoredProcedure;
                SqlDataAdapter pParentsAdapter = new SqlDataAdapter(pCmd);
                oTagTreeDataSet = new DataSet();
                pParentsAdapter.Fill(oTagTreeDataSet, "TreeParents");
            }

            // An empty result leaves the tree with no nodes, which LoadTree then reads to disable
            // New and Edit.
            if (oTagTreeDataSet.Tables[0].Rows.Count > 0)
            {
				foreach (DataRow row in oTagTreeDataSet.Tables[0].Rows) 
				{
					TreeNode childNode = new TreeNode();
					childNode.Text = (string)row["Name"];
					tNode n;
					n.id = (int)row["ID"];
					n.parent = (int)row["Parent"];

					// A root with no TreeOrder gets -1 here, while AddChildren uses 0 for the same
					// case. A drag swap writes these values back to the database.
					if (!row["TreeOrder"].Equals(System.DBNull.Value)) 
					{
						n.order = (int)row["TreeOrder"];
					}
					else
					{
						n.order = -1;
					}

                    if (!row["Tag"].Equals(System.DBNull.Value))
                    {
                        n.tagXml = (string)row["Tag"];
                    }
                    else
                    {
                        // A null Tag becomes an empty string, so later code can test Length
                        // without a null check.
                        n.tagXml = "";
                    }

                    if (!row["TokenNodeID"].Equals(System.DBNull.Value))
                    {
                        n.TokenID = (int)row["TokenNodeID"];
                    }
                    else
                    {
                        n.TokenID = 0;
                    }

                    // Build a bize tag list to verify on the consistency.
                    if (this.m_alTreeTags.Count == 0 && n.tagXml.Length > 0)
                    {
                        this.m_alTreeTags.LoadSerialization(n.tagXml);
                    }

					// The row values are stored in the tNode struct on the node's Tag; the
					// handlers cast it back to read id, parent, order and tagXml.
					childNode.Tag = n;
					// Clearing the selection keeps the new root from being added under the node
					// that the previous AddChildren pass left selected.
					this.treeView1.SelectedNode = null;
					this.treeView1.Nodes.Add(childNode);
					// Loads the whole subtree of this root before moving on to the next root, so
					// the tree is built depth first.
					this.AddChildren(childNode, pplusConn);
				}
			}
		}

        /// <summary>
		/// Recurse the descendents to build the tree.
		/// </summary>
		/// <param name="oParent"></param>
		/// <param name="pplusConn"></param>
        private void AddChildren(TreeNode oParent, SqlConnection pplusConn)
		{
            // Issues one stored-procedure call per node, so building a tree of N nodes makes N+1
            // round trips on the same open connection.
            using (SqlCommand pCmd = new SqlCommand("GetChildren3", pplusConn))
            {
				pCmd.CommandType = CommandType.StoredProcedure;
				SqlParameter pParentParam = pCmd.Parameters.Add("@Parent", SqlDbType.Int);
				
				// The parent's id comes from the tNode that BuildProductTree or an earlier call to
				// this method stored on the node.
				tNode oParentNode = (tNode) oParent.Tag;
				
				pParentParam.Value = oParentNode.id;
				SqlDataAdapter pAdapter = new SqlDataAdapter(pCmd);
                DataSet oPPlusDataSet = new DataSet();
                pAdapter.Fill(oPPlusDataSet, "Children");
            
                if (oPPlusDataSet.Tables[0].Rows.Count > 0)
                {
				    foreach (DataRow row in oPPlusDataSet.Tables[0].Rows) 
				    {
					    TreeNode childNode = new TreeNode();
					    childNode.Text = (string)row["Name"];
					    tNode n;
					    n.id = (int)row["ID"];
					    n.parent = (int)row["Parent"];

					    // A null TreeOrder on a child becomes 0, unlike the -1 used for roots.
					    if (row["TreeOrder"].Equals(System.DBNull.Value)) 
					    {
						    n.order = 0;
					    }
					    else
					    {
						    n.order = (int)row["TreeOrder"];
					    }

			            if (!row["Tag"].Equals(System.DBNull.Value))
			            {
			                n.tagXml = (string)row["Tag"];
			            }
			            else
			            {
			                n.tagXml = "";
			            }

			            if (!row["TokenNodeID"].Equals(System.DBNull.Value))
			            {
			                n.TokenID = (int)row["TokenNodeID"];
			            }
			            else
			            {
			                n.TokenID = 0;
			            }

					    childNode.Tag = n;
					    // The child is attached through SelectedNode, so the selection moves as
					    // the tree is built and is left on the last parent visited.
					    this.treeView1.SelectedNode = oParent;
					    this.treeView1.SelectedNode.Nodes.Add(childNode);
					    // Recursion stops at nodes for which the procedure returns no rows.
					    this.AddChildren(childNode, pplusConn);
				    }
			    }
            }
		}

		/// <summary>
		/// Convert the image from the database to a Bitmap
		/// </summary>
		/// <param name="row"></param>
		/// <returns></returns>
		private Bitmap LoadIcon(DataRow row)
		{
			// Wraps the byte array from the Icon column in a memory stream and decodes it as a
			// Bitmap.
			Bitmap b = null;
			if (row["Icon"] != null)
			{
				System.IO.MemoryStream stream = new System.IO.MemoryStream((byte[])row["Icon"]);
				b = new Bitmap(stream);
			}
			return b;
		}

		/// <summary>
		/// Given the location, find the node that was dropped on.
		/// </summary>
		/// <param name="x"></param>
		/// <param name="y"></param>
		/// <returns></returns>
		private TreeNode FindTreeNode(int x, int y) 
		{
			// first find a node close to the pointer, so we can
			// start visiting all nodes from there-by-hand.
			TreeNode foundNode = this.treeView1.Nodes[0];

			// The node bounds are in tree view client space, so the screen point is converted
			// to that space itself, with no margin.
            System.Drawing.Point p = new System.Drawing.Point(x, y);
			p = this.treeView1.PointToClient(p);

			// now visit all nodes to check if it's the one.
			for ( ; foundNode != null ; foundNode = foundNode.NextVisibleNode) 
			{
				if (foundNode.Bounds.Contains(p)) 
				{
					return foundNode;
				}
			}

			return null;
		}

        /// <summary>
        /// Depth-first collection of every descendant id under parentId, appended to delNodes in
        /// visit order. For example, with 3 under 1 and 4 under 3, a call for 1 adds 3 then 4.
        /// </summary>
        private void FindDescendents(ArrayList delNodes, int parentId, SqlConnection pplusConn)
		{
            // Uses one plain parameterized query per node visited instead of the stored procedures
            // used when building the tree.
            using (SqlCommand pCmd = new SqlCommand("select * from tree where parent = @Parent", pplusConn)) 
            {
				pCmd.CommandType = CommandType.Text;
                pCmd.Parameters.Add("@Parent", SqlDbType.Int).Value = parentId;
	
				SqlDataAdapter pAdapter = new SqlDataAdapter(pCmd);
                
                DataSet oDataSet = new DataSet();
                pAdapter.Fill(oDataSet, "tree");

				if (oDataSet.Tables["tree"].Rows.Count == 0) 
				{
					return;
				}

				foreach (DataRow row in oDataSet.Tables["tree"].Rows) 
				{
					int nId = (int)row["id"];
					delNodes.Add(nId);
					// Each child's own children are listed before its next sibling is visited.
					this.FindDescendents(delNodes, nId, pplusConn);
				}
            }
		}

        /// <summary>
        ///   Add a new tag and stored in to the serialized tree
        /// </summary>
        private void AddTag()
        {
            // The add is refused once the count reaches the maximum, so with a maximum of 10
            // the warning first shows at 10 tags. The count is taken from the
            // reference set, not from the node shown.
            if (m_alTreeTags.Count >= m_nMaxTreeTags)
            {
                MessageBox.Show("Maximum number of Tree Tags are " + m_nMaxTreeTags.ToString() + "!", "Warning");

                return;
            }

            TormeVex.ConfiguratorAndEditor.TreeTag oModifiedTag = new TormeVex.ConfiguratorAndEditor.TreeTag();
            
            // The dialog gets a fresh empty tag, and the false argument marks this as an add
            // rather than an edit.
            frmTreeTag oTreeTag = new frmTreeTag();
            oTreeTag.Initialize(false, oModifiedTag);

            // The dialog can ask this form whether a name already exists; the check runs against
            // m_alTreeTags, which comes from the first root with tags.
            oTreeTag.IsDuplicateTag += new frmTreeTag.IsDuplicateTagHandler(this.OnIsDuplicateTag);

            if (oTreeTag.ShowDialog() == DialogResult.OK)
            {
                using (SqlConnection oConnection = m_AO.GetOpenBrandPPConnection())
                {
                    AddNewTagToDB(oTreeTag.ModifiedTag, oConnection);

                    // Reloading rebuilds m_alTreeTags, so the next count and duplicate checks
                    // include the new tag.
                    LoadTree(oConnection);
                }

                // The list view is reset because the node objects it showed were replaced by the
                // reload.
                InitializeListView(null);
            }
        }

        /// <summary>
        ///   Add Tag to the Tag tree database as tag is stored as serialize string
        ///   in to the
        /// </summary>
        /// <param name="newTag"></param>
        /// <param name="pplusConn"></param>
        private void AddNewTagToDB(TormeVex.ConfiguratorAndEditor.TreeTag newTag, SqlConnection pplusConn)
        {
            // Reads every row of the Tree table, so the new tag is appended to all nodes, not only
            // to the selected one.
            string strSQL = "SELECT ID, Tag FROM Tree";

            using (SqlCommand oCmd = new SqlCommand(strSQL, pplusConn))
            {
                oCmd.CommandType = CommandType.Text;

                SqlDataAdapter oAdapter = new SqlDataAdapter(oCmd);

                DataSet oDataSet = new DataSet();
            
                // Create the commands.
                SqlCommandBuilder oCommands = new SqlCommandBuilder(oAdapter);

                // Set the missing SchemaAction property to AddWithKey because SelectCommand has primary key info
                oAdapter.MissingSchemaAction = MissingSchemaAction.AddWithKey;

                oAdapter.Fill(oDataSet, "Tree");

                // Each row's tag string is loaded, extended and written back in memory; nothing
                // reaches the database until Update runs after the loop.
                for (int x = 0; x < oDataSet.Tables[0].Rows.Count; x++)
                {
                    DataRow oRow = oDataSet.Tables[0].Rows[x];
                    TormeVex.ConfiguratorAndEditor.TreeTagList alTags = new TormeVex.ConfiguratorAndEditor.TreeTagList();
                    
                    string strXml = "";
                    
                    // A row with a null Tag starts from an empty list and ends up holding just the
                    // new tag.
                    if (oRow["Tag"] != DBNull.Value)
                    {
                        strXml = (string) oRow["Tag"];

                        alTags.LoadSerialization(strXml);
                    }

                    alTags.Add(newTag);

                    strXml = alTags.GetSerialization();

                    oRow["Tag"] = strXml;
                }

                // SqlCommandBuilder builds the UPDATE from the select, which needs the ID key
                // loaded through AddWithKey, and only rows whose Tag changed are sent.
                oAdapter.Update(oDataSet, "Tree");
            }
        }

        /// <summary>
        ///   Edit a tag
        /// </summary>
        private void EditTag()
        {
            // The placeholder row has a null Tag, so it passes this check and is stopped by the
            // null test below.
            if (listView1.SelectedItems.Count == 0)
            {
                return;
            }

            TormeVex.ConfiguratorAndEditor.TreeTag oTag = (TormeVex.ConfiguratorAndEditor.TreeTag)listView1.SelectedItems[0].Tag;
            // m_oSelectedNode is set only by double-click, so the edit applies to the node whose
            // tags are listed, not to the node currently highlighted in the tree.
            if (oTag == null || m_oSelectedNode == null)
            {
                return;
            }
            frmTreeTag oTreeTag = new frmTreeTag();
            // The true argument opens the dialog in edit mode on the existing tag object; the
            // result is read back from ModifiedTag.
            oTreeTag.Initialize(true, oTag);

            if (oTreeTag.ShowDialog() == DialogResult.OK)
            {
                using (SqlConnection oConnection = m_AO.GetOpenBrandPPConnection())
                {
                    // The node's stored tNode gives the id that EditTagToDB uses to pick the rows
                    // to change.
                    tNode oTreeNode = (tNode)m_oSelectedNode.Tag;

                    this.EditTagToDB(oTreeTag.ModifiedTag, oTreeNode, oConnection);

                    LoadTree(oConnection);
                }

                InitializeListView(null);
            }
        }

        /// <summary>
        /// Edit the tag to the DB after modifying the tag
        /// </summary>
        /// <remarks>
        ///   If the node is a root node then the trees modified would be the DefaultValue not Value</remarks>
        private void EditTagToDB(TormeVex.ConfiguratorAndEditor.TreeTag modifiedTag, tNode selectedTreeNode, SqlConnection pplusConn)
        {
            // Changes the edited node and its direct children only; grandchildren and other nodes
            // keep their values.
            int nNode = selectedTreeNode.id;

            string strSQL = "SELECT ID, Parent, Tag FROM Tree ";
            // The same @ID parameter serves both conditions, selecting the node's own row plus
            // every row whose parent it is.
            strSQL += "WHERE ID = @ID OR Parent = @ID";

            using (SqlCommand oCmd = new SqlCommand(strSQL, pplusConn)) 
            {
				oCmd.CommandType = CommandType.Text;
                oCmd.Parameters.Add("@ID", SqlDbType.Int).Value = nNode;
				SqlDataAdapter oAdapter = new SqlDataAdapter(oCmd);
                DataSet oDataSet = new DataSet();

                // Create the commands.
                SqlCommandBuilder oCommands = new SqlCommandBuilder(oAdapter);

                // Set the missing SchemaAction property to AddWithKey because SelectCommand has primary key info
                oAdapter.MissingSchemaAction = MissingSchemaAction.AddWithKey;

                oAdapter.Fill(oDataSet, "Tree");

                for (int x = 0; x < oDataSet.Tables[0].Rows.Count; x++)
                {
                    DataRow oRow = oDataSet.Tables[0].Rows[x];
                    string strXml = (string)oRow["Tag"];

                    TormeVex.ConfiguratorAndEditor.TreeTagList alTags = new TormeVex.ConfiguratorAndEditor.TreeTagList();

                    alTags.LoadSerialization(strXml);

                    for (int y = 0; y < alTags.Count; y++)
                    {
                        TormeVex.ConfiguratorAndEditor.TreeTag oModifiedTag = alTags[y];
                        // Names are compared without regard to case, and only the first match in a
                        // row is changed before the break.
                        if (oModifiedTag.Name.ToUpper() == modifiedTag.Name.ToUpper())
                        {
                            // On the edited node itself the tag's Value changes. On each child the
                            // same value becomes the DefaultValue. For example, editing node 5's
                            // tag Color to Red sets Value to Red on row 5 and DefaultValue to Red
                            // on every row whose Parent is 5.
                            if ((int)oRow["ID"] == selectedTreeNode.id)
                            {
                                oModifiedTag.Value = modifiedTag.Value;
                            }
                            else
                            {
                                oModifiedTag.DefaultValue = modifiedTag.Value;
                            }
                            break;
                        }
                    }

                    // Every selected row is serialized again and assigned, even when no tag in it
                    // matched.
                    strXml = alTags.GetSerialization();

                    oRow["Tag"] = strXml;
                }

                // The adapter writes the changed Tag columns back by primary key in one Update
                // call.
                oAdapter.Update(oDataSet, "Tree");
            }
        }

        /// <summary>
        ///   Delete a tag
        /// </summary>
        private void DeleteTag() 
        {
            // Needs a real tag item; the placeholder row carries no Tag and is ignored.
            if (listView1.SelectedItems.Count == 0 || listView1.SelectedItems[0].Tag == null)
            {
                return;
            }

            DialogResult dlgResult = MessageBox.Show("Are you sure you want to " +
                "delete this tag?", "Confirm delete", MessageBoxButtons.YesNo);

            if (dlgResult == DialogResult.Yes) 
            {

                // Only the tag's Name is used further on, so the delete removes that name from
                // every node.
                TormeVex.ConfiguratorAndEditor.TreeTag oDeletedTag = (TormeVex.ConfiguratorAndEditor.TreeTag)listView1.SelectedItems[0].Tag;

                using (SqlConnection oConnection = m_AO.GetOpenBrandPPConnection())
                {
                    DeleteTagFromDB(oDeletedTag, oConnection);

                    LoadTree(oConnection);
                }

                InitializeListView(null);
            }
        }

        /// <summary>
        /// Delete Tag from Database
        /// </summary>
        /// <remarks>
        ///   Even if no tags are selected the default value of the tag and child
        ///   node tag value will go to ZERO. Only we want to delete from the Tag 
        ///   but not from the Default Value of the tag
        /// </remarks>
        private void DeleteTagFromDB(TormeVex.ConfiguratorAndEditor.TreeTag deletedTag, SqlConnection pplusConn)
        {
            // Reads every row, so the tag is removed across the whole tree and not only from the
            // node shown.
            string strSQL = "SELECT ID, Tag FROM Tree";

            using (SqlCommand oCmd = new SqlCommand(strSQL, pplusConn))
            {
                oCmd.CommandType = CommandType.Text;
                SqlDataAdapter oAdapter = new SqlDataAdapter(oCmd);
                DataSet oDataSet = new DataSet();

                // Create the commands.
                SqlCommandBuilder oCommands = new SqlCommandBuilder(oAdapter);

                // Set the missing SchemaAction property to AddWithKey because SelectCommand has primary key info
                oAdapter.MissingSchemaAction = MissingSchemaAction.AddWithKey;

                oAdapter.Fill(oDataSet, "Tree");

                for (int x = 0; x < oDataSet.Tables[0].Rows.Count; x++)
                {
                    DataRow oRow = oDataSet.Tables[0].Rows[x];
                    string strXml = (string)oRow["Tag"];

                    TormeVex.ConfiguratorAndEditor.TreeTagList alTags = new TormeVex.ConfiguratorAndEditor.TreeTagList();

                    // A node without the tag keeps its list unchanged, apart from being serialized
                    // again.
                    alTags.LoadSerialization(strXml);

                    for (int y = 0; y < alTags.Count; y++)
                    {
                        // Case-insensitive match; at most one entry per node is removed because of
                        // the break.
                        if (alTags[y].Name.ToUpper() == deletedTag.Name.ToUpper())
                        {
                            alTags.RemoveAt(y);
                            break;
                        }
                    }

                    strXml = alTags.GetSerialization();

                    oRow["Tag"] = strXml;
                }

                // All modified rows are written back in one adapter Update.
                oAdapter.Update(oDataSet, "Tree");
            }
        }

        /// <summary>
        ///  Find whether the tag is duplicate or not.
        /// </summary>
        /// <param name="oTag"></param>
        /// <returns>true - It is duplicate, false - not found</returns>
        private bool IsDupicateTag(TormeVex.ConfiguratorAndEditor.TreeTag oTag)
        {
            // Returns true when a tag of the same name already exists in the reference set.
            bool fnResult = false;

            for (int i = 0; i < m_alTreeTags.Count; i++)
            {
                // Both names are trimmed and upper-cased, so " color" and "Color" count as the
                // same tag.
                if (m_alTreeTags[i].Name.Trim().ToUpper() == oTag.Name.Trim().ToUpper())
                {
                    fnResult = true;
                    break;
                }
            }

            return fnResult;
        }

        /// <summary>
        ///    Click event OK Button
        /// </summary>
        private void butDone_Click(object sender, System.EventArgs e)
        {
            // Setting DialogResult closes the modal form and returns OK to whoever opened it.
            this.DialogResult = DialogResult.OK;
        }

        /// <summary>
        ///   MouseUp event on the tree node
        /// </summary>
        private void treeView1_MouseUp(object sender, System.Windows.Forms.MouseEventArgs e)
        {
        }

        /// <summary>
        ///   Event called when you drag and drop a tree node
        /// </summary>
        private void treeView1_DragEnter(object sender, System.Windows.Forms.DragEventArgs e)
        {
        	// Only a TreeNode payload is accepted, matching the node sent by ItemDrag. A text drag
        	// from elsewhere is refused.
        	if (e.Data.GetDataPresent(typeof(TreeNode)))
            {
                e.Effect = DragDropEffects.Move;
            }
            else
            {
                e.Effect = DragDropEffects.None;
            }
        }

        /// <summary>
        ///   When the tree node is been dragged over the control
        /// </summary>
        private void treeView1_DragOver(object sender, System.Windows.Forms.DragEventArgs e)
        {
            // Runs repeatedly while the pointer moves; it tracks which node lies under the pointer
            // and expands it so nested targets can be reached.
            if (e.Data.GetDataPresent(typeof(TreeNode)))
            {
                e.Effect = DragDropEffects.Move;

                // DragEventArgs coordinates are in screen space, which FindTreeNode converts to
                // the control's client space.
                TreeNode oNode = this.FindTreeNode(e.X, e.Y);

                // Over empty space the current selection is collapsed and dropNode falls back to
                // the dragged node.
                if (oNode == null)
                {
                    if (treeView1.SelectedNode != null)
                    {
                        treeView1.SelectedNode.Collapse();
                    }
                    dropNode = currentNode;
                    return;
                }

                // Acts only when the pointer enters a different node, so a node is not collapsed
                // and expanded again on every move.
                if (oNode != this.dropNode)
                {
                    // collapse the previous dropNode, and update the reference to the new one
                    dropNode.Collapse();
                    // dropNode starts as the dragged node from ItemDrag, so the first collapse
                    // above applies to the dragged node itself.
                    dropNode = oNode;

                    // select and expand it
                    this.treeView1.SelectedNode = this.dropNode;
                    this.treeView1.SelectedNode.Expand();
                }
            }
            else
            {
                e.Effect = DragDropEffects.None;
            }
        }

        /// <summary>
        ///    When the tree node is been dragged and dropped.
        /// </summary>
        private void treeView1_DragDrop(object sender, System.Windows.Forms.DragEventArgs e)
        {
            // A drop on empty space does nothing and leaves the database untouched.
            TreeNode n = this.FindTreeNode(e.X, e.Y);
            if (n == null)
            {
                return;
            }
            tNode dropped = (tNode)n.Tag;
            // currentNode was set by ItemDrag when this drag began.
            tNode current = (tNode)this.currentNode.Tag;
            // The dragged node's parent decides between reordering and moving; it is null when a
            // root is dragged.
            TreeNode targetParent = currentNode.Parent;

            using (SqlConnection pplusConn = this.m_AO.GetOpenBrandPPConnection())
            {

                // A root that is dragged, or a node dropped on a sibling, swaps TreeOrder with the
                // target and keeps its parent.
                if ((targetParent == null) || (dropped.parent == current.parent))
                {
                    string s1 = "update tree set TreeOrder = @TreeOrder where ID = @ID";

                    using (SqlCommand cmd = new SqlCommand(s1, pplusConn))
                    {
                        cmd.CommandType = CommandType.Text;
                        // The two updates swap the order values. For example, if the dragged node
                        // has order 2 and the target has order 5, the dragged node gets 5 and the
                        // target gets 2.
                        cmd.Parameters.Add("@TreeOrder", SqlDbType.Int).Value = dropped.order;
                        cmd.Parameters.Add("@ID", SqlDbType.Int).Value = current.id;
                        cmd.ExecuteNonQuery();
                    }

                    string s2 = "update tree set TreeOrder = @TreeOrder where ID = @ID";

                    using (SqlCommand cmd = new SqlCommand(s2, pplusConn))
                    {
                        cmd.CommandType = CommandType.Text;
                        cmd.Parameters.Add("@TreeOrder", SqlDbType.Int).Value = current.order;
                        cmd.Parameters.Add("@ID", SqlDbType.Int).Value = dropped.id;
                        cmd.ExecuteNonQuery();
                    }

                    // After a sibling swap currentNode points at the shared parent; after a root
                    // swap it stays on the dragged node.
                    if (targetParent != null)
                    {
                        currentNode = targetParent;
                    }
                }
                else 
                {
                    // Climbs from the target's parent to the root and stops the move if the
                    // dragged node is on that path, since a node cannot be placed under its own
                    // descendant.
                    for (TreeNode oAncestor = n.Parent; oAncestor != null; oAncestor = oAncestor.Parent)
                    {
                        if (oAncestor == currentNode)
                        {
                            return;
                        }
                    }

                    // Makes the drop target the new parent of the dragged node; the node's
                    // TreeOrder value is not changed.
                    string s3 = "update tree set Parent = @Parent where ID = @ID";

                    using (SqlCommand cmd = new SqlCommand(s3, pplusConn))
                    {
                        cmd.CommandType = CommandType.Text;
                        cmd.Parameters.Add("@Parent", SqlDbType.Int).Value = dropped.id;
                        cmd.Parameters.Add("@ID", SqlDbType.Int).Value = current.id;
                        cmd.ExecuteNonQuery();
                    }

                    // Points currentNode at the old parent; the reload below then replaces every
                    // node object anyway.
                    currentNode = targetParent;
                }

                // The tree is rebuilt from the database so the control shows the new order or
                // parent.
                LoadTree(pplusConn);
            }
        }

        /// <summary>
        ///    Event when the tree node is moved 
        /// </summary>
        private void treeView1_ItemDrag(object sender, System.Windows.Forms.ItemDragEventArgs e)
        {
            // Only the dragged node is recorded; dropNode starts equal to it so DragOver has a
            // node to collapse on its first move.
            this.currentNode = (TreeNode)e.Item;
            this.dropNode = currentNode;
            // DoDragDrop runs a modal loop and returns only after the drop or cancel, so DragOver
            // and DragDrop see the currentNode set here. The node travels as data so only drags
            // started here are accepted; the node itself is taken from currentNode.
            this.DoDragDrop(currentNode, DragDropEffects.Move);
        }

        /// <summary>
        ///    Event Click on the Button New Root
        /// </summary>
        private void butNewRoot_Click(object sender, System.EventArgs e)
        {
            // A parent id of 0 is what marks the new node as a root.
            ProductTreeNode treeNode = new ProductTreeNode();
            treeNode.ParentTreeID = 0;
			            
            frmTreeNode newTree = new frmTreeNode(m_AO, treeNode);
            // Both OK and a non-empty name are required; cancelling or leaving the name blank
            // saves nothing.
            if ((newTree.ShowDialog() == DialogResult.OK) && (newTree.TxtName != "")) 
            {
                // Serializing the reference set and loading it into a new list gives a separate
                // copy, so resetting values below leaves m_alTreeTags unchanged.
                string tagXML = this.m_alTreeTags.GetSerialization();
                TormeVex.ConfiguratorAndEditor.TreeTagList oList = new TormeVex.ConfiguratorAndEditor.TreeTagList();
                oList.LoadSerialization(tagXML);

                for (int i = 0; i < oList.Count; i++)
                {
                    TormeVex.ConfiguratorAndEditor.TreeTag oTreeTag = oList[i];
                    // A new root gets every known tag, with each value set to its default.
                    oTreeTag.Value = oTreeTag.DefaultValue;
                }

                tagXML = oList.GetSerialization();
                treeNode.TagXML = tagXML;


                // The node is saved through the data access layer rather than this form's SQL,
                // then the tree is reloaded from the database.
                m_AO.DataAccess.SaveSingleTreeNode(treeNode);
                using (SqlConnection pplusConn = m_AO.GetOpenBrandPPConnection())
                {
                    LoadTree(pplusConn);
                }
                InitializeListView(null);

                // All branches are collapsed because the reload has just replaced every node.
                treeView1.CollapseAll();
            }
        }

        /// <summary>
        ///   Add New Node
        ///   we can add a new node if a root node exists or we select a node under which we can 
        ///   add a new node.
        /// </summary>
        private void butNew_Click(object sender, System.EventArgs e)
        {
            // A null selection is handled below, though the button is disabled when the tree is
            // empty.
            currentNode = this.treeView1.SelectedNode;
			tNode current;

			if (currentNode != null) 
			{
				current = (tNode)currentNode.Tag;
			} 
			else 
			{
				// Without a selection the parent id is 0, so the new node is created as a root.
				current.id = 0;
			}

			ProductTreeNode treeNode = new ProductTreeNode();
			treeNode.ParentTreeID = current.id;
			            
            frmTreeNode newTree = new frmTreeNode(m_AO, treeNode);
            if ((newTree.ShowDialog() == DialogResult.OK) && (newTree.TxtName != "")) 
            {

                string tagXML = "";
                // A child takes its tags from the selected parent; with no parent it takes the
                // reference set used for roots.
                if (currentNode != null)
                {
                    tagXML = ((tNode)currentNode.Tag).tagXml;
                }
                else if (this.m_alTreeTags != null)
                {
                    tagXML = this.m_alTreeTags.GetSerialization();
                }

                TormeVex.ConfiguratorAndEditor.TreeTagList oList = new TormeVex.ConfiguratorAndEditor.TreeTagList();

                // A blank tag string skips loading, and the new node gets the serialization of an
                // empty list.
                if (tagXML.Trim().Length > 0)
                {
                    oList.LoadSerialization(tagXML);

                    for (int i = 0; i < oList.Count; i++)
                    {
                        TormeVex.ConfiguratorAndEditor.TreeTag oTreeTag = oList[i];
                        // Each tag inherits its default as the starting value, matching how
                        // EditTagToDB pushes a parent's value into its children's defaults.
                        oTreeTag.Value = oTreeTag.DefaultValue;
                    }
                }

                tagXML = oList.GetSerialization();
                treeNode.TagXML = tagXML;

                m_AO.DataAccess.SaveSingleTreeNode(treeNode);
                using (SqlConnection pplusConn = m_AO.GetOpenBrandPPConnection())
                {
                    LoadTree(pplusConn);
                }

                InitializeListView(null);

                treeView1.CollapseAll();
            }
        }

        /// <summary>
        ///    Edit a Tree Node
        /// </summary>
        private void butEdit_Click(object sender, System.EventArgs e)
        {
            // Edits the highlighted node, which can differ from m_oSelectedNode chosen by
            // double-click.
            currentNode = this.treeView1.SelectedNode;
			if (currentNode != null) 
			{
				tNode current = (tNode)currentNode.Tag;
                // Loads a fresh copy of the node from the data layer instead of reusing the values
                // cached in tNode.
                ProductTreeNode treeNode = m_AO.DataAccess.GetSingleTreeNode(current.id);

                frmTreeNode editForm = new frmTreeNode(m_AO, treeNode);
                editForm.InitProductGroups();

                // Saving happens only when the dialog returns OK and the node reports a change;
                // otherwise the tree is not reloaded.
                if ((editForm.ShowDialog(this) == DialogResult.OK)
                    && treeNode.NeedsSave)
                {
                    m_AO.DataAccess.SaveSingleTreeNode(treeNode);
                    using (SqlConnection pplusConn = m_AO.GetOpenBrandPPConnection())
                    {
                        LoadTree(pplusConn);
                    }

                    InitializeListView(null);

                    treeView1.CollapseAll();
                }
            }
        }

        /// <summary>
        ///    Delete a single tree node with the tag specific to it
        /// </summary>
        private void butDelete_Click(object sender, System.EventArgs e)
        {
            // Deletes the highlighted node together with its entire subtree.
            currentNode = this.treeView1.SelectedNode;
			if (currentNode != null) 
			{
				tNode current = (tNode)currentNode.Tag;
		        DialogResult dlgResult = MessageBox.Show("Are you sure you want to " +
						"delete this node?  \n\nIf any windowsets have been assigned to this " +
						"\nnode (or any of it's descendents), you will need \nto manually reassign them to a new node.", "Confirm delete", MessageBoxButtons.YesNo);

                if (dlgResult == DialogResult.Yes) 
                {
                    using (SqlConnection pplusConn = m_AO.GetOpenBrandPPConnection())
                    {
                        // The list starts with the selected id; FindDescendents then appends every
                        // id below it.
                        ArrayList idList = new ArrayList();
                        idList.Add(current.id);
                        this.FindDescendents(idList, current.id, pplusConn);
                        // Builds one placeholder per id. For ids 7, 12 and 15 the text becomes
                        // "delete from tree where id in (@id0,@id1,@id2)", so no id value is
                        // placed in the SQL text itself.
                        string strIDs = "delete from tree where id in (";
                        for (int i = 0; i < idList.Count; i++)
                        {
                            if (i < idList.Count - 1)
                            {
                                strIDs += "@id" + i + ",";
                            }
                            else 
                            {
                                strIDs += "@id" + i + ")";
                            }
                        }

                        using (SqlCommand pCmd = new SqlCommand(strIDs, pplusConn)) 
                        {
                            pCmd.CommandType = CommandType.Text;
                            for (int i = 0; i < idList.Count; i++)
                            {
                                pCmd.Parameters.Add("@id" + i, SqlDbType.Int).Value = idList[i];
                            }

                            // ExecuteNonQuery returns the number of rows deleted; a total below
                            // the number of ids found shows the error, but the steps after it
                            // still run.
                            if (pCmd.ExecuteNonQuery() != idList.Count) 
                            {
                                MessageBox.Show("Failed to delete all nodes!", "Error");
                            }
                        }

                        // Product group links are removed for every collected id, whatever the
                        // delete count was.
                        for (int i = 0; i < idList.Count; i++)
                        {
                            m_AO.DataAccess.DeleteProductGroupLinks(LinkedObjectsForProductGroups.Tree, (int)idList[i]);
                        }

                        // Reloaded on the same connection before it closes, so the tree reflects
                        // the deletion.
                        LoadTree(pplusConn);
                    }
                    InitializeListView(null);

                    treeView1.CollapseAll();
                }
			}
        }

        /// <summary>
        ///   Add a new tag
        /// </summary>
        private void btnAddTag_Click(object sender, System.EventArgs e)
        {
            this.AddTag();
        }

        /// <summary>
        ///   Edit a Tag
        /// </summary>
        private void btnEditTag_Click(object sender, System.EventArgs e)
        {
            // The selection check is repeated inside EditTag, which also requires a double-clicked
            // node.
            if (listView1.SelectedItems.Count > 0) 
            {
                this.EditTag();
            }
        }

        /// <summary>
        ///   Delete a tag
        /// </summary>
        private void btnDeleteTag_Click(object sender, System.EventArgs e)
        {
            if (listView1.SelectedItems.Count > 0) 
            {
                this.DeleteTag();
            }
        }

        /// <summary>
        /// Event raised when forTag Form raises IsDuplicateTag
        /// </summary>
        /// <param name="oTag"></param>
        /// <returns></returns>
        private bool OnIsDuplicateTag(TormeVex.ConfiguratorAndEditor.TreeTag oTag)
        {
            // A null tag is reported as not duplicated.
            if (oTag == null)
            {
                return false;
            }

            return this.IsDupicateTag(oTag);
        }

        /// <summary>
        ///  Mouse double click on the tree node
        /// </summary>
        private void treeView1_DoubleClick(object sender, EventArgs e)
        {
            // Double-click is the only way to choose the node whose tags are listed and edited.
            TreeNode n = treeView1.SelectedNode;

            if (n == null) return;

            this.lblTagView.Text = "Tree View";
            ArrayList alParentNodes = new ArrayList();

            // Starts from the parent, so alParentNodes holds the ancestors nearest first and the
            // root last; it stays empty for a root.
            TreeNode oParentNode = FindRoot(n.Parent, alParentNodes);
            if (oParentNode != null)
            {
                // Walks backwards so the caption reads from root to node. For Root > A > B,
                // double-clicking B gives "Tree View - Root - A - B".
                for (int i = alParentNodes.Count - 1; i > -1; i--)
                {
                    TreeNode oTreeNode = (TreeNode)alParentNodes[i];
                    this.lblTagView.Text += " - " + oTreeNode.Text;
                }
            }

            this.lblTagView.Text += " - " + n.Text;
            // Remembered for EditTag, which writes changes to this node and its children.
            m_oSelectedNode = n;

            tNode obTreeNode = (tNode)n.Tag;
            TormeVex.ConfiguratorAndEditor.TreeTagList oTagList = new TormeVex.ConfiguratorAndEditor.TreeTagList();
            
            // A node with no tag string shows the placeholder, which also clears m_oSelectedNode
            // again.
            if (obTreeNode.tagXml.Length > 0)
            {
                oTagList.LoadSerialization(obTreeNode.tagXml);
                this.InitializeListView(oTagList);
            }
            else
            {
                this.InitializeListView(null);
            }
        }

        /// <summary>
        ///   Find the root node for a node 
        /// </summary>
        private TreeNode FindRoot(TreeNode node, ArrayList alParentNodes)
        {
            // Adds node and each ancestor above it to alParentNodes, in order from node up to the
            // root, and returns the root.
            if (node == null) return null;

            // Recurses once per level, so the depth of recursion equals the node's depth in the
            // tree.
            if (node.Parent != null)
            {
                alParentNodes.Add(node);
                return FindRoot(node.Parent, alParentNodes);
            }

            alParentNodes.Add(node);
            return node;
        }
    }
}
