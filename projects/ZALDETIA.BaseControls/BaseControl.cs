/*
 * Pairs an optional tree on the left with a tab control on the right, where each tab hosts a
 * caller-supplied control and carries a TagObject in its Tag. Callers add, find and close tabs
 * through the public methods, which match pages by the tag's ID, its name, or its ID plus the
 * string form of its Object, so every tab's Tag must be a TagObject. Tree clicks, both context
 * menus and the drawn close box on each tab are turned into public events for the host to handle.
 * The owner-draw handler and the click handler compute the same DPI-scaled close-box rectangle, so
 * the drawn box and its hit area line up.
 */
using System;
using System.Drawing;
using System.Collections;
using System.ComponentModel;
using System.Windows.Forms;

namespace ZALDETIA.BaseControls
{
    public class BaseControl : System.Windows.Forms.UserControl
    {
        /// <summary>
        /// Protected so derived controls can fill the tree and use the menu items; its context menu
        /// is cmTreeViewLeft and its images come from iTreeViewLeft.
        /// </summary>
        protected System.Windows.Forms.TreeView tvLeft;
        protected System.Windows.Forms.ContextMenu cmTreeViewLeft;
        protected System.Windows.Forms.MenuItem miNew;
        protected System.Windows.Forms.MenuItem miEdit;
        protected System.Windows.Forms.MenuItem miDelete;
        protected System.Windows.Forms.MenuItem miSeperator;
        protected System.Windows.Forms.MenuItem miNew2;
        protected System.Windows.Forms.MenuItem miEdit2;
        protected System.Windows.Forms.MenuItem miDelete2;
        /// <summary>
        /// Required designer variable.
        /// </summary>
        private System.Windows.Forms.Splitter splitter1;
        private System.Windows.Forms.Panel pnlMain;
        private System.Windows.Forms.ImageList iTreeViewLeft;
        private System.Windows.Forms.ContextMenuStrip cmsTabStripTop;
        private System.Windows.Forms.ToolStripMenuItem miSave;
        private System.Windows.Forms.ToolStripMenuItem miClose;
        private System.ComponentModel.IContainer components;

        /// <summary>
        /// Scroll margin, in pixels, applied to every UserControl hosted in a tab so its content
        /// keeps a small gap from the scroll edges.
        /// </summary>
        private const int AUTOSCROLL_MARGIN_HEIGHT = 6;

        private System.Windows.Forms.ToolStripMenuItem miDeleteItem;
        private System.Windows.Forms.ToolStripMenuItem miCopy;
        private TabControl tcMain;


        private const int AUTOSCROLL_MARGIN_WIDTH = 6;


        /// <summary>
        /// Side of the close box in pixels at 96 DPI; DrawItem and MouseClick both scale it by the
        /// screen DPI.
        /// </summary>
        private const int CLOSE_SIZE = 10;
        /// <summary>
        /// Cleared by CloseTabPageFromID, CloseTabPageFromIndex and CloseTabPage together with
        /// isAddTabEnabled.
        /// </summary>
        public bool isMessageShowed = false;

        public event System.EventHandler TreeViewDoubleClick;
        public event System.EventHandler TreeViewNewNode;
        public event System.EventHandler TreeViewEditNode;
        public event System.EventHandler TreeViewDeleteNode;
        public event System.EventHandler TreeViewNewNode2;
        public event System.EventHandler TreeViewEditNode2;
        public event System.EventHandler TreeViewDeleteNode2;

        public event System.EventHandler TabPageSave;
        public event System.EventHandler TabPageClose;
        public event System.EventHandler TabStripPanelDeleteItem;
        public event System.EventHandler TabStripPanelCopyItem;

        /// <summary>
        /// Set to false by AddTabPage when the 20-page cap is reached, and set back to true only by
        /// the close methods that also clear isMessageShowed.
        /// </summary>
        public bool isAddTabEnabled = true;

        public BaseControl()
        {
            // This call is required by the Windows.Forms Designer.
            InitializeComponent();
        }

        /// <summary>
        /// Lets the host enable or disable the Save entry of the tab context menu; the Delete and
        /// Copy properties below do the same for their entries.
        /// </summary>
        public bool menuSaveEnabled
        {
            get { return miSave.Enabled; }
            set { miSave.Enabled = value; }
        }

        public bool menuDeleteEnabled
        {
            get { return miDeleteItem.Enabled; }
            set { miDeleteItem.Enabled = value; }
        }

        public bool menuCopyEnabled
        {
            get { return miCopy.Enabled; }
            set { miCopy.Enabled = value; }
        }

        #region Component Designer generated code
        /// <summary>
        /// Clean up any resources being used.
        /// </summary>
        protected override void Dispose(bool disposing)
        {
            // Releases the components container, which owns the context menu strip and the image
            // list created in InitializeComponent.
            if (disposing)
            {
                if (components != null)
                {
                    components.Dispose();
                }
            }
            base.Dispose(disposing);
        }

        #endregion

        /// <summary>
        /// Shows or hides the tree and its splitter together: they are added only when both are
        /// absent and removed only when both are present, so repeated calls with the same argument
        /// change nothing.
        /// </summary>
        public virtual void Initialize(bool showTree)
        {
            if (showTree)
            {
                if (!this.Controls.Contains(tvLeft) && !this.Controls.Contains(splitter1))
                    this.Controls.AddRange(new Control[] {
                        tvLeft,
                        splitter1
                    });
            }
            else if (this.Controls.Contains(tvLeft) && this.Controls.Contains(splitter1))
            {
                this.Controls.Remove(tvLeft);
                this.Controls.Remove(splitter1);
            }
        }

        /// <summary>
        /// Reselects an existing page instead of adding a duplicate; otherwise fills a new page
        /// with boundControl and selects it. At 20 pages nothing is added and isAddTabEnabled
        /// becomes false, which is the value returned; tagObj must be a TagObject.
        /// </summary>
        public bool AddTabPage(string text, int imageIndex, Object tagObj, Control boundControl)
        {
            int index = 0;
            TagObject tag = (TagObject)tagObj;
            // The lookup uses the tag's Name when its ID is 0 and its ID otherwise, so ID 0 tags
            // are told apart only by name.
            if (IsPanelItemExist(tag, ref index))
            {
                tcMain.SelectedIndex = index;
                return true;
            }

            if (tcMain.TabPages.Count < 20)
            {
                // The bound control fills the page, and a UserControl also gets auto-scroll so
                // content larger than the page can be scrolled.
                boundControl.Dock = DockStyle.Fill;
                if (boundControl is UserControl)
                {
                    UserControl c = (UserControl)boundControl;
                    c.AutoScroll = true;
                    c.AutoScrollMargin = new Size(AUTOSCROLL_MARGIN_WIDTH, AUTOSCROLL_MARGIN_HEIGHT);
                }
                TabPage tp = new TabPage();
                tp.Tag = tag;
                tp.Text = text;
                tp.ImageIndex = imageIndex;
                tp.Controls.Add(boundControl);
                tcMain.TabPages.Add(tp);
                index = tcMain.TabPages.IndexOf(tp);
                tcMain.SelectedIndex = index;
            }
            else
                isAddTabEnabled = false;
            return isAddTabEnabled;
        }

        /// <summary>
        /// Opens one page per ID and location pair, where the location is the string form of the
        /// tag's Object, and reselects an existing match. It has no page cap and does not touch
        /// isAddTabEnabled.
        /// </summary>
        public void AddTabStripPanelJournal(string text, int imageIndex, Object tagObj, Control boundControl)
        {
            int index = 0;
            TagObject tag = (TagObject)tagObj;

            if (IsPanelJournalLocationExist(tag.ID, Convert.ToString(tag.Object), ref index))
            {
                tcMain.SelectedIndex = index;
                return;
            }

            boundControl.Dock = DockStyle.Fill;
            if (boundControl is UserControl)
            {
                UserControl c = (UserControl)boundControl;
                c.AutoScroll = true;
                c.AutoScrollMargin = new Size(AUTOSCROLL_MARGIN_WIDTH, AUTOSCROLL_MARGIN_HEIGHT);
            }
            TabPage tp = new TabPage();
            tp.Tag = tag;
            // The title joins the text and the location; text "Journal" with Object "Main" gives
            // "Journal - Main".
            tp.Text = text + " - " + Convert.ToString(tag.Object);
            tp.ImageIndex = imageIndex;
            tp.Controls.Add(boundControl);
            tcMain.TabPages.Add(tp);
            index = tcMain.TabPages.IndexOf(tp);
            tcMain.SelectedIndex = index;

        }

        /// <summary>
        /// Removes pages whose tag ID equals id, then re-enables adding tabs and clears the message
        /// flag.
        /// </summary>
        public void CloseTabPageFromID(int id)
        {
            for (int i = 0; i < tcMain.TabPages.Count; i++)
            {
                if (((TagObject)((TabPage)tcMain.TabPages[i]).Tag).ID == id)
                {
                    tcMain.TabPages.RemoveAt(i);
                }
            }
            isAddTabEnabled = true;
            isMessageShowed = false;
        }

        /// <summary>
        /// Matches the same ID plus location pair that AddTabStripPanelJournal uses; unlike the
        /// other close methods it leaves isAddTabEnabled and isMessageShowed unchanged.
        /// </summary>
        public void CloseTabStripPanelJournal(int id, string locationName)
        {
            for (int i = 0; i < tcMain.TabPages.Count; i++)
            {
                TagObject t = (TagObject)((TabPage)tcMain.TabPages[i]).Tag;
                if (t.ID == id && Convert.ToString(t.Object) == locationName)
                {
                    tcMain.TabPages.RemoveAt(i);
                }
            }
        }

        public void CloseTabPageFromIndex(int index)
        {
            tcMain.TabPages.RemoveAt(index);
            isAddTabEnabled = true;
            isMessageShowed = false;
        }

        /// <summary>
        /// Does nothing when no tab is selected, that is when SelectedIndex is -1.
        /// </summary>
        public void CloseTabPage()
        {
            int index = tcMain.SelectedIndex;
            if (index >= 0)
            {
                tcMain.TabPages.RemoveAt(index);
                isAddTabEnabled = true;
                isMessageShowed = false;
            }
        }

        public int SelectedTabPageIndex
        {
            get { return tcMain.SelectedIndex; }
            set { tcMain.SelectedIndex = value; }
        }

        /// <summary>
        /// Returns an empty string when no tab is selected, and the setter is ignored in that case.
        /// </summary>
        public string SelectedTabPageText
        {
            get
            {
                string text = "";
                int index = tcMain.SelectedIndex;
                if (index >= 0)
                {
                    text = tcMain.TabPages[index].Text;
                }
                return text;
            }
            set
            {
                int index = tcMain.SelectedIndex;
                if (index >= 0)
                {
                    tcMain.TabPages[index].Text = value;
                }
            }
        }

        public TabPage SelectedTabPage
        {
            get
            {
                if (tcMain.SelectedIndex > -1)
                {
                    return (TabPage)tcMain.TabPages[tcMain.SelectedIndex];
                }
                return null;
            }
        }

        /// <summary>
        /// Requires a selected tab that holds at least one control; it returns the first control,
        /// which AddTabPage and AddTabStripPanelJournal place there as boundControl.
        /// </summary>
        public Control SelectedTabPageControl()
        {
            return (Control)tcMain.TabPages[tcMain.SelectedIndex].Controls[0];
        }

        public virtual void AddTreeNode(string text, object obj)
        {
            AddTreeNode(text, obj, null);
        }

        /// <summary>
        /// Parent nodes use image 0 and child nodes image 1 of iTreeViewLeft; child text comes from
        /// each item's ToString and child Tags stay unset. The new node becomes the selected node.
        /// </summary>
        public virtual void AddTreeNode(string text, object obj,
                                        ArrayList childNodes)
        {
            TreeNode nd = new TreeNode(text, 0, 0);
            nd.Tag = obj;
            if (childNodes != null && childNodes.Count > 0)
            {
                for (int i = 0; i < childNodes.Count; i++)
                {
                    TreeNode childNode = new TreeNode(childNodes[i].ToString(), 1, 1);
                    nd.Nodes.Add(childNode);
                }
            }
            tvLeft.Nodes.Add(nd);
            tvLeft.SelectedNode = nd;
        }

        public void RemoveTreeNode(int index)
        {
            tvLeft.Nodes.RemoveAt(index);
        }

        /// <summary>
        /// Removes the selected node and closes the first tab whose tag ID equals the node's
        /// TagObject ID; a node must be selected and tagged with a TagObject.
        /// </summary>
        public void RemoveTreeNode()
        {
            TreeNode node = tvLeft.SelectedNode;
            tvLeft.Nodes.Remove(node);

            int index = 0;
            TagObject tag = (TagObject)node.Tag;
            if (IsPanelItemExist(tag.ID, ref index))
            {
                tcMain.TabPages.RemoveAt(index);
            }
        }

        public bool IsPanelItemExist(int id)
        {
            int index = 0;
            return IsPanelItemExist(id, ref index);
        }

        /// <summary>
        /// Stops at the first match and writes its position to index; when nothing matches, index
        /// keeps the caller's value and the result is false. Example: a tag with ID 0 and Name
        /// "Orders" matches a page whose tag Name is "Orders", while a tag with ID 5 matches a page
        /// with ID 5 whatever its name.
        /// </summary>
        public bool IsPanelItemExist(TagObject tag, ref int index)
        {
            TabPage tp;
            bool result = false;
            for (int i = 0; i < tcMain.TabPages.Count; i++)
            {
                tp = (TabPage)tcMain.TabPages[i];
                TagObject t = (TagObject)tp.Tag;
                if ((tag.ID == 0 && tag.Name == t.Name) || (tag.ID != 0 && t.ID == tag.ID))
                {
                    result = true;
                    index = i;
                    break;
                }
            }
            return result;
        }

        /// <summary>
        /// Matches by ID only, even when id is 0, unlike the TagObject overload above.
        /// </summary>
        public bool IsPanelItemExist(int id, ref int index)
        {
            TabPage tp;
            bool result = false;
            for (int i = 0; i < tcMain.TabPages.Count; i++)
            {
                tp = (TabPage)tcMain.TabPages[i];
                TagObject t = (TagObject)tp.Tag;
                if (t.ID == id)
                {
                    result = true;
                    index = i;
                    break;
                }
            }
            return result;
        }

        /// <summary>
        /// Returns false without changing anything when index is outside the page range.
        /// </summary>
        public bool ChangePanelItemTag(TagObject tag, int index)
        {
            if (index < 0 || index >= tcMain.TabPages.Count)
                return false;

            TabPage tp = tcMain.TabPages[index];
            tp.Tag = tag;

            return true;
        }

        public bool IsPanelJournalLocationExist(int id, String locationName, ref int index)
        {
            TabPage tp;
            bool result = false;
            for (int i = 0; i < tcMain.TabPages.Count; i++)
            {
                tp = (TabPage)tcMain.TabPages[i];
                TagObject t = (TagObject)tp.Tag;
                if (t.ID == id && Convert.ToString(t.Object) == locationName)
                {
                    result = true;
                    index = i;
                    break;
                }
            }
            return result;
        }

        /// <summary>
        /// Searches depth first only under the first root node, whose own tag is not compared. On
        /// the first match it focuses the tree, scrolls the node into view, selects it and raises
        /// TreeViewEditNode through miEdit_Click, which reads the selection just set.
        /// </summary>
        public void SelectItem(int ID)
        {
            bool Found = false;
            TreeNode Parent = tvLeft.Nodes.Count > 0 ? tvLeft.Nodes[0] : null; //get ref to the root node
            if (Parent == null) return;
            //--Start the folder nodes loop
            foreach (TreeNode Child in Parent.Nodes)
            {
                if (((TagObject)Child.Tag).ID == ID)
                {
                    tvLeft.Focus();
                    Child.EnsureVisible();
                    tvLeft.SelectedNode = Child;
                    Found = true;
                    miEdit_Click(Child, EventArgs.Empty);
                    return;
                }
                if (Found == true) return;
                Found = CheckChildren(Child, ID);   //recursive function call, loop thru to search the file
                if (Found == true) return;
            }//--end folder nodes loop
        }

        /// <summary>
        /// Recursive helper for SelectItem that applies the same select-and-edit steps to the first
        /// match in the subtree and returns true so callers stop searching.
        /// </summary>
        private bool CheckChildren(TreeNode Parent, int ID)
        {
            bool Found = false;
            foreach (TreeNode Child in Parent.Nodes)
            {
                if (((TagObject)Child.Tag).ID == ID)
                {
                    tvLeft.Focus();
                    Child.EnsureVisible();
                    tvLeft.SelectedNode = Child;
                    Found = true;
                    miEdit_Click(Child, EventArgs.Empty);
                    break;
                }
                if (Found == true) break;
                Found = CheckChildren(Child, ID);   //recursive function call, loop thru to search the file
                if (Found == true) break;
            }

            return Found;
        }

        /// <summary>
        /// Builds the tree, the splitter and the panel holding the tab control, applies sizes and
        /// texts from the resources, and wires each menu item and mouse event to the handlers
        /// below.
        /// </summary>
        private void InitializeComponent()
        {
            this.components = new System.ComponentModel.Container();
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(BaseControl));
            this.cmsTabStripTop = new System.Windows.Forms.ContextMenuStrip(this.components);
            this.miSave = new System.Windows.Forms.ToolStripMenuItem();
            this.miDeleteItem = new System.Windows.Forms.ToolStripMenuItem();
            this.miClose = new System.Windows.Forms.ToolStripMenuItem();
            this.miCopy = new System.Windows.Forms.ToolStripMenuItem();
            this.tvLeft = new System.Windows.Forms.TreeView();
            this.cmTreeViewLeft = new System.Windows.Forms.ContextMenu();
            this.miNew = new System.Windows.Forms.MenuItem();
            this.miEdit = new System.Windows.Forms.MenuItem();
            this.miDelete = new System.Windows.Forms.MenuItem();
            this.miSeperator = new System.Windows.Forms.MenuItem();
            this.miNew2 = new System.Windows.Forms.MenuItem();
            this.miEdit2 = new System.Windows.Forms.MenuItem();
            this.miDelete2 = new System.Windows.Forms.MenuItem();
            this.iTreeViewLeft = new System.Windows.Forms.ImageList(this.components);
            this.splitter1 = new System.Windows.Forms.Splitter();
            this.pnlMain = new System.Windows.Forms.Panel();
            this.tcMain = new System.Windows.Forms.TabControl();
            this.cmsTabStripTop.SuspendLayout();
            this.pnlMain.SuspendLayout();
            this.SuspendLayout();
            // 
            // cmsTabStripTop
            // 
            this.cmsTabStripTop.Items.AddRange(new System.Windows.Forms.ToolStripItem[] {
            this.miSave,
            this.miDeleteItem,
            this.miClose,
            this.miCopy});
            this.cmsTabStripTop.Name = "cmTabStripTop";
            resources.ApplyResources(this.cmsTabStripTop, "cmsTabStripTop");
            this.cmsTabStripTop.Opening += new System.ComponentModel.CancelEventHandler(this.cmsTabStripTop_Opening);
            // 
            // miSave
            // 
            this.miSave.Name = "miSave";
            resources.ApplyResources(this.miSave, "miSave");
            this.miSave.Click += new System.EventHandler(this.miSave_Click);
            // 
            // miDeleteItem
            // 
            this.miDeleteItem.Name = "miDeleteItem";
            resources.ApplyResources(this.miDeleteItem, "miDeleteItem");
            this.miDeleteItem.Click += new System.EventHandler(this.miDeleteItem_Click);
            // 
            // miClose
            // 
            this.miClose.Name = "miClose";
            resources.ApplyResources(this.miClose, "miClose");
            this.miClose.Click += new System.EventHandler(this.miClose_Click);
            // 
            // miCopy
            // 
            this.miCopy.Name = "miCopy";
            resources.ApplyResources(this.miCopy, "miCopy");
            this.miCopy.Click += new System.EventHandler(this.miCopy_Click);
            // 
            // tvLeft
            // 
            this.tvLeft.ContextMenu = this.cmTreeViewLeft;
            resources.ApplyResources(this.tvLeft, "tvLeft");
            this.tvLeft.ImageList = this.iTreeViewLeft;
            this.tvLeft.Name = "tvLeft";
            this.tvLeft.DoubleClick += new System.EventHandler(this.tvLeft_DoubleClick);
            this.tvLeft.MouseDown += new System.Windows.Forms.MouseEventHandler(this.tvLeft_MouseDown);
            // 
            // cmTreeViewLeft
            // 
            this.cmTreeViewLeft.MenuItems.AddRange(new System.Windows.Forms.MenuItem[] {
            this.miNew,
            this.miEdit,
            this.miDelete,
            this.miSeperator,
            this.miNew2,
            this.miEdit2,
            this.miDelete2});
            this.cmTreeViewLeft.Popup += new System.EventHandler(this.cmTreeViewLeft_Popup);
            // 
            // miNew
            // 
            this.miNew.Index = 0;
            resources.ApplyResources(this.miNew, "miNew");
            this.miNew.Click += new System.EventHandler(this.miNew_Click);
            // 
            // miEdit
            // 
            this.miEdit.Index = 1;
            resources.ApplyResources(this.miEdit, "miEdit");
            this.miEdit.Click += new System.EventHandler(this.miEdit_Click);
            // 
            // miDelete
            // 
            this.miDelete.Index = 2;
            resources.ApplyResources(this.miDelete, "miDelete");
            this.miDelete.Click += new System.EventHandler(this.miDelete_Click);
            // 
            // miSeperator
            // 
            this.miSeperator.Index = 3;
            resources.ApplyResources(this.miSeperator, "miSeperator");
            // 
            // miNew2
            // 
            this.miNew2.Index = 4;
            resources.ApplyResources(this.miNew2, "miNew2");
            this.miNew2.Click += new System.EventHandler(this.miNew2_Click);
            // 
            // miEdit2
            // 
            this.miEdit2.Index = 5;
            resources.ApplyResources(this.miEdit2, "miEdit2");
            this.miEdit2.Click += new System.EventHandler(this.miEdit2_Click);
            // 
            // miDelete2
            // 
            this.miDelete2.Index = 6;
            resources.ApplyResources(this.miDelete2, "miDelete2");
            this.miDelete2.Click += new System.EventHandler(this.miDelete2_Click);
            // 
            // iTreeViewLeft
            // 
            this.iTreeViewLeft.ImageStream = ((System.Windows.Forms.ImageListStreamer)(resources.GetObject("iTreeViewLeft.ImageStream")));
            this.iTreeViewLeft.TransparentColor = System.Drawing.Color.Transparent;
            this.iTreeViewLeft.Images.SetKeyName(0, "");
            this.iTreeViewLeft.Images.SetKeyName(1, "");
            this.iTreeViewLeft.Images.SetKeyName(2, "");
            // 
            // splitter1
            // 
            resources.ApplyResources(this.splitter1, "splitter1");
            this.splitter1.Name = "splitter1";
            this.splitter1.TabStop = false;
            // 
            // pnlMain
            // 
            this.pnlMain.Controls.Add(this.tcMain);
            resources.ApplyResources(this.pnlMain, "pnlMain");
            this.pnlMain.Name = "pnlMain";
            // 
            // tcMain
            // 
            this.tcMain.ContextMenuStrip = this.cmsTabStripTop;
            resources.ApplyResources(this.tcMain, "tcMain");
            this.tcMain.DrawMode = System.Windows.Forms.TabDrawMode.OwnerDrawFixed;
            this.tcMain.HotTrack = true;
            this.tcMain.Name = "tcMain";
            this.tcMain.SelectedIndex = 0;
            this.tcMain.DrawItem += new System.Windows.Forms.DrawItemEventHandler(this.tcMain_DrawItem);
            this.tcMain.MouseClick += new System.Windows.Forms.MouseEventHandler(this.tcMain_MouseClick);
            this.tcMain.MouseDown += new System.Windows.Forms.MouseEventHandler(this.tcMain_MouseDown);
            // 
            // BaseControl
            // 
            resources.ApplyResources(this, "$this");
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.Controls.Add(this.pnlMain);
            this.Controls.Add(this.splitter1);
            this.Controls.Add(this.tvLeft);
            this.Name = "BaseControl";
            this.cmsTabStripTop.ResumeLayout(false);
            this.pnlMain.ResumeLayout(false);
            this.ResumeLayout(false);

        }

        /// <summary>
        /// Lets the tab menu open only when the mouse is over the selected tab's header and that
        /// tab's first control has the type name "AddEditItemMaster"; any other case cancels the
        /// opening. tcMain_MouseDown runs first and selects the tab under a right-click, so the
        /// selected tab is the one under the cursor.
        /// </summary>
        private void cmsTabStripTop_Opening(object sender, System.ComponentModel.CancelEventArgs e)
        {
            bool aktif = false;
            System.Windows.Forms.TabPage sel = this.SelectedTabPage;
            if (sel != null)							//If a tabpage is Selected
            {
                if (sel.Controls.Count > 0)				//If the tabpage has a control
                {
                    if (tcMain.GetTabRect(tcMain.TabPages.IndexOf(sel)).Contains(tcMain.PointToClient(System.Windows.Forms.Cursor.Position)))
                    {
                        if (sel.Controls[0].GetType().Name == "AddEditItemMaster")
                            aktif = true;
                    }
                }
            }
            if (!aktif)
            {
                e.Cancel = true;
                return;
            }
        }

        /// <summary>
        /// A right-click selects the tab under the pointer, so the tab context menu and its Save,
        /// Delete, Close and Copy actions apply to that tab.
        /// </summary>
        private void tcMain_MouseDown(object sender, System.Windows.Forms.MouseEventArgs e)
        {
            if (e.Button == MouseButtons.Right)
            {
                for (int i = 0; i < tcMain.TabPages.Count; i++)
                {
                    if (tcMain.GetTabRect(i).Contains(e.Location))
                    {
                        tcMain.SelectedTab = tcMain.TabPages[i];
                        return;
                    }
                }
            }
        }

        /// <summary>
        /// Hit-tests a left click against the close box of the selected tab using the same geometry
        /// as tcMain_DrawItem. At 144 DPI the offset is 13*144/96 = 19.5, rounded to 20, and the
        /// size is 15, so a tab at X 0 with width 100 has its box from X 80 to 95, starting 2
        /// pixels below the tab top.
        /// </summary>
        private void tcMain_MouseClick(object sender, System.Windows.Forms.MouseEventArgs e)
        {
            if (e.Button == System.Windows.Forms.MouseButtons.Left)
            {
                using (Graphics g = CreateGraphics())
                {
                    int x = e.X;
                    int y = e.Y;
                    Rectangle r = tcMain.GetTabRect(tcMain.SelectedIndex);
                    r.Offset(r.Width - Convert.ToInt32(13 * g.DpiX / 96), 2);
                    r.Width = Convert.ToInt32(CLOSE_SIZE * g.DpiX / 96);
                    r.Height = Convert.ToInt32(CLOSE_SIZE * g.DpiY / 96);
                    // Strict comparisons leave the box's border pixels outside the hit area.
                    if (x > r.X && x < r.Right && y > r.Y && y < r.Bottom)
                    {
                        TabPage t = (TabPage)tcMain.TabPages[tcMain.SelectedIndex];
                        if (TabPageClose != null)
                            TabPageClose(t, new EventArgs());
                    }
                }
            }
        }

        /// <summary>
        /// Passes the selected node, possibly null, as the sender so handlers know which node was
        /// double-clicked.
        /// </summary>
        private void tvLeft_DoubleClick(object sender, System.EventArgs e)
        {
            TreeNode nd = tvLeft.SelectedNode;
            if (TreeViewDoubleClick != null)
                TreeViewDoubleClick(nd, new EventArgs());
        }

        /// <summary>
        /// The sender is the tree itself, since creating a node does not depend on a selection.
        /// </summary>
        private void miNew_Click(object sender, System.EventArgs e)
        {
            if (TreeViewNewNode != null)
                TreeViewNewNode(tvLeft, new EventArgs());
        }

        /// <summary>
        /// Also called by SelectItem and CheckChildren after they select a node; handlers receive
        /// the node as the sender.
        /// </summary>
        private void miEdit_Click(object sender, System.EventArgs e)
        {
            TreeNode nd = tvLeft.SelectedNode;
            if (nd == null) return;

            if (TreeViewEditNode != null)
                TreeViewEditNode(nd, new EventArgs());
        }

        private void miDelete_Click(object sender, System.EventArgs e)
        {
            TreeNode nd = tvLeft.SelectedNode;
            if (nd == null) return;

            if (TreeViewDeleteNode != null)
                TreeViewDeleteNode(nd, new EventArgs());
        }

        /// <summary>
        /// Sends the selected TabPage as the sender; the same pattern is used by Close, Delete and
        /// Copy.
        /// </summary>
        private void miSave_Click(object sender, System.EventArgs e)
        {
            if (tcMain.TabPages.Count > 0)
            {
                TabPage t = (TabPage)tcMain.TabPages[tcMain.SelectedIndex];
                if (TabPageSave != null)
                    TabPageSave(t, new EventArgs());
            }
        }

        private void miClose_Click(object sender, System.EventArgs e)
        {
            if (tcMain.TabPages.Count > 0)
            {
                TabPage t = (TabPage)tcMain.TabPages[tcMain.SelectedIndex];
                if (TabPageClose != null)
                    TabPageClose(t, new EventArgs());
            }
        }

        private void miNew2_Click(object sender, System.EventArgs e)
        {
            if (TreeViewNewNode2 != null)
                TreeViewNewNode2(tvLeft, new EventArgs());
        }

        private void miEdit2_Click(object sender, System.EventArgs e)
        {
            TreeNode nd = tvLeft.SelectedNode;
            if (nd == null) return;

            if (TreeViewEditNode2 != null)
                TreeViewEditNode2(nd, new EventArgs());
        }

        private void miDelete2_Click(object sender, System.EventArgs e)
        {
            TreeNode nd = tvLeft.SelectedNode;
            if (nd == null) return;

            if (TreeViewDeleteNode2 != null)
                TreeViewDeleteNode2(nd, new EventArgs());
        }

        private void cmTreeViewLeft_Popup(object sender, System.EventArgs e)
        {

        }

        /// <summary>
        /// A right-click selects the node under the pointer, or clears the selection over empty
        /// space, so the Edit and Delete items act on that node or return early.
        /// </summary>
        private void tvLeft_MouseDown(object sender, System.Windows.Forms.MouseEventArgs e)
        {
            TreeView tv = (TreeView)sender;
            TreeNode nd = tv.GetNodeAt(e.X, e.Y);
            if (e.Button == MouseButtons.Right)
                tv.SelectedNode = nd;
        }

        private void miDeleteItem_Click(object sender, System.EventArgs e)
        {
            if (tcMain.TabPages.Count > 0)
            {
                TabPage t = (TabPage)tcMain.TabPages[tcMain.SelectedIndex];
                if (TabStripPanelDeleteItem != null)
                    TabStripPanelDeleteItem(t, new EventArgs());
            }
        }

        private void miCopy_Click(object sender, System.EventArgs e)
        {
            if (tcMain.TabPages.Count > 0)
            {
                TabPage t = (TabPage)tcMain.TabPages[tcMain.SelectedIndex];
                if (TabStripPanelCopyItem != null)
                    TabStripPanelCopyItem(t, new EventArgs());
            }
        }

        /// <summary>
        /// Fills the tab background, then the title, then the close box with a diagonal cross inset
        /// 3 pixels. The selected tab uses the Control color and the others ControlLightLight. The
        /// box is scaled with the control's DPI, while drawing goes to e.Graphics.
        /// </summary>
        private void tcMain_DrawItem(object sender, DrawItemEventArgs e)
        {
            try
            {
                using (Graphics g = CreateGraphics())
                {
                    Rectangle bounds = tcMain.GetTabRect(e.Index);

                    using (Brush bg = new SolidBrush(e.State == DrawItemState.Selected ?
                                                 SystemColors.Control : SystemColors.ControlLightLight))
                    {
                        e.Graphics.FillRectangle(bg, bounds);
                    }

                    e.Graphics.DrawString(tcMain.TabPages[e.Index].Text, Font, SystemBrushes.ControlText, bounds.X + 2, bounds.Y + 2);
                    // Draw close button
                    using (Pen borderPen = new Pen(Color.White))
                    {
                        // Moves the tab rectangle onto the close box so the white border, the dark
                        // fill and the cross all share one rectangle.
                        bounds.Offset(bounds.Width - Convert.ToInt32(13 * g.DpiX / 96), 2);
                        bounds.Width = Convert.ToInt32(CLOSE_SIZE * g.DpiX / 96);
                        bounds.Height = Convert.ToInt32(CLOSE_SIZE * g.DpiY / 96);
                        e.Graphics.DrawRectangle(borderPen, bounds);
                    }

                    using (Brush b = new SolidBrush(SystemColors.ControlDark))
                    {
                        e.Graphics.FillRectangle(b, bounds);
                    }

                    using (Pen p = new Pen(Color.Black))
                    {
                        Point p1 = new Point(bounds.X + 3, bounds.Y + 3);
                        Point p2 = new Point(bounds.X + bounds.Width - 3, bounds.Y + bounds.Height - 3);
                        e.Graphics.DrawLine(p, p1, p2);
                        p1 = new Point(bounds.X + 3, bounds.Y + bounds.Height - 3);
                        p2 = new Point(bounds.X + bounds.Width - 3, bounds.Y + 3);
                        e.Graphics.DrawLine(p, p1, p2);
                    }
                    // Any exception in this handler is swallowed by the empty catch, so a failed
                    // draw leaves the tab unpainted with no error.
                }
            }
            catch (Exception)
            {

            }
        }
    }

    /// <summary>
    /// Represents the TagObject class.
    /// </summary>
    public class TagObject
    {
        #region attributes

        /// <summary>
        /// Payload of the tag; journal pages compare its string form to find their location.
        /// </summary>
        private object m_oObject;
        private int m_iID;

        #endregion
        #region Constructor

        /// <summary>
        /// Initializes a TagObject with no parameters.
        /// </summary>
        public TagObject() : this(string.Empty, 0, null) { }

        /// <summary>
        /// Initializes a TagObject with an ID and generic object.
        /// </summary>
        /// <param name="id">The tag ID.</param>
        /// <param name="obj">A generic object.</param>
        public TagObject(int id, object obj) : this(id.ToString(), id, obj) { }

        /// <summary>
        /// Initializes a TagObject with a name, its ID, and a generic object.
        /// </summary>
        /// <param name="Name">The tag name.</param>
        /// <param name="id">The tag ID.</param>
        /// <param name="obj">A generic object.</param>
        public TagObject(string Name, int id, object obj)
        {
            // When ID is 0, the tab lookups in BaseControl match on Name, so Name alone must
            // identify such tags. The (id, obj) constructor sets Name to the ID's decimal text,
            // for example "42" for ID 42.
            this.Name = Name;
            m_iID = id;
            m_oObject = obj;
        }
        #endregion

        #region Property Accessors
        /// <summary>
        /// Gets/sets the Object variable.
        /// </summary>
        public object Object
        {
            get { return m_oObject; }
            set { m_oObject = value; }
        }

        /// <summary>
        /// Gets/sets the Id variable.
        /// </summary>
        public int ID
        {
            get { return m_iID; }
            set { m_iID = value; }
        }

        /// <summary>
        /// Gets/sets the Name variable.
        /// </summary>
        public string Name { get; set; }
        #endregion
    }
}
