/*
 * Builds a modal dialog for editing one product tree node. The constructor first fills the token
 * drop-down from the TokenNodes table, then copies the node's fields into the text boxes. The OK
 * handler checks the name and order, writes every field back onto the same node object and, for
 * nodes that already have a record, saves the linked product groups before closing with OK.
 * InitProductGroups takes the record ID from the ID box, so it only has an effect after the
 * constructor has put an existing node's numeric ID there.
 */
using System;
using System.Data.SqlClient;
using System.Windows.Forms;
using TormeVex.ProductGroups;
using WeltaRiaEditor;
using WeltaRiaEditor.ProductGroups;
using WeltaRiaEditor.TemplatesLogicCore;

namespace WeltaRiaEditor
{
    public class frmTreeNode : System.Windows.Forms.Form
    {
        /// <summary>
        /// Supplies the window icon and the open database connection, and is passed on to the
        /// product-group control.
        /// </summary>
        private EditorAppObject m_AO;
        /// <summary>
        /// The node being edited; it is changed in place, and only when OK passes the name and
        /// order checks.
        /// </summary>
        private ProductTreeNode m_Node;
        private System.Windows.Forms.TextBox txtID;
        private System.Windows.Forms.TextBox txtName;
        private System.Windows.Forms.Button butOK;
        private System.Windows.Forms.Button butCancel;
        private System.Windows.Forms.TextBox txtOrder;
        private System.Windows.Forms.ComboBox cmbToken;
        private WeltaRiaEditor.ProductGroups.ctlProductGroups ctlLinkedProductGroups;
        private System.Windows.Forms.TextBox txtShortInfo;
        private System.Windows.Forms.TextBox txtLongInfo;
        private System.Windows.Forms.ToolTip toolTip1;
        private System.Windows.Forms.TextBox txtImageLocation;
        private System.Windows.Forms.Label lblImageLocation;
        private System.Windows.Forms.TextBox txtQuestionName;
        private System.Windows.Forms.Label lblQuestionName;
        private System.ComponentModel.IContainer components;
        private System.Windows.Forms.GroupBox gbxQuestionInfoLink;
        private System.Windows.Forms.Label lblQuestionMarketingText;
        private System.Windows.Forms.Label lblQuestionInfoLinkIconURL;
        private System.Windows.Forms.Label lblQuestionInfoLinkURL;
        private System.Windows.Forms.GroupBox gbxAnswerInfoLink;
        private System.Windows.Forms.Label lblAnswerInfoLinkTooltipMessage;
        private System.Windows.Forms.Label lblAnswerInfoLinkIconURL;
        private System.Windows.Forms.Label lblAnswerInfoLinkURL;
        private System.Windows.Forms.TextBox txtQuestionInfoLinkURL;
        private System.Windows.Forms.TextBox txtQuestionInfoLinkIconURL;
        private System.Windows.Forms.TextBox txtQuestionMarketingText;
        private System.Windows.Forms.TextBox txtAnswerInfoLinkURL;
        private System.Windows.Forms.TextBox txtAnswerInfoLinkToolTip;
        private System.Windows.Forms.TableLayoutPanel tlpMain;
        private System.Windows.Forms.TableLayoutPanel tlpQuestionInfo;
        private System.Windows.Forms.TableLayoutPanel tlpQuestionInfoLink;
        private System.Windows.Forms.TableLayoutPanel tlpAnswerInfoLink;
        private System.Windows.Forms.Panel pnlMain;
        private System.Windows.Forms.TextBox txtAnswerInfoLinkIconURL;

        /// <summary>
        /// One entry in the token drop-down; ToString makes the combo box show Name while keeping
        /// ID for lookup.
        /// </summary>
        private class TokenNode
		{
			public int ID; 
			public string Name;		
			public override string ToString()
			{
				return Name;
			}
		}
     
        /// <summary>
        /// LoadTokens must run before TokenID is assigned below, because the TokenID setter can
        /// only select an item that is already in the combo box.
        /// </summary>
        public frmTreeNode(EditorAppObject AO, ProductTreeNode Node)
        {
            InitializeComponent();
            
            m_AO = AO;
            if (AO.AppIcon != null)
            {
                this.Icon = AO.AppIcon;
            }
            LoadTokens();
    		
            m_Node = Node;
            txtName.Text = Node.Name;
            // Int32.MaxValue means the node has no order yet and shows as an empty box; OK rejects
            // an empty order, so the user has to type a number before saving.
            if (Node.TreeOrder == Int32.MaxValue)
                txtOrder.Text = String.Empty;
            else
                txtOrder.Text = Node.TreeOrder.ToString();
            
            // A node with no record gets an empty ID box, which makes InitProductGroups fail to
            // parse and leave the product-group control uninitialised.
            if (Node.RecordExists)
               txtID.Text = Node.ID.ToString();
            else
               txtID.Text = String.Empty;
            
			TokenID = Node.TokenNodeID;
			this.txtShortInfo.Text = Node.ShortInfo;
			this.txtLongInfo.Text = Node.LongInfo;
			this.txtImageLocation.Text = Node.ImageLocation;
            this.txtQuestionName.Text = Node.QuestionName;
            this.txtQuestionInfoLinkURL.Text = Node.QuestionInfoLinkURL;
            this.txtQuestionInfoLinkIconURL.Text = Node.QuestionInfoLinkIconURL;
            this.txtQuestionMarketingText.Text = Node.QuestionMarketingText;
            this.txtAnswerInfoLinkURL.Text = Node.AnswerInfoLinkURL;
            this.txtAnswerInfoLinkIconURL.Text = Node.AnswerInfoLinkIconURL;
            this.txtAnswerInfoLinkToolTip.Text = Node.AnswerInfoLinkToolTipMessage;
            // The designer size becomes the smallest size, so the layout cannot be shrunk below
            // it.
            this.MinimumSize = this.Size;
        }
        public string TxtName
        {
            set
            {
                txtName.Text = value;
            }
            get
            {
                return txtName.Text;
            }
        }

		/// <summary>
		/// BeginUpdate and EndUpdate hold back repainting while the list is rebuilt; tokens appear
		/// sorted by name. Reading a row whose Name is NULL makes GetString throw.
		/// </summary>
		private void LoadTokens()
		{
			cmbToken.BeginUpdate();	
			cmbToken.Items.Clear();
			using(SqlConnection Conn = m_AO.GetOpenBrandPPConnection())
			{
				using(SqlCommand Cmd = new SqlCommand("select ID, Name from TokenNodes order by Name", Conn))
				{
					using (SqlDataReader Read = Cmd.ExecuteReader())
						{
							while (Read.Read())
							{
								TokenNode node = new TokenNode();
								node.ID = Read.GetInt32(0);
								node.Name = Read.GetString(1);
								cmbToken.Items.Add(node);
							}
							Read.Close();
						}
				}
			}	
			cmbToken.EndUpdate();		
		}

        /// <summary>
        /// Raw text of the ID box; whatever is set here is what InitProductGroups later parses.
        /// </summary>
        public string TxtID
        {
            set
            {
                txtID.Text = value;
            }
            get
            {
                return txtID.Text;
            }
        }

        public string TxtOrder
        {
            set
            {
                txtOrder.Text = value;
            }
            get
            {
                return txtOrder.Text;
            }
        }
        
		/// <summary>
		/// The setter selects the first item with a matching ID; if none matches, the current
		/// selection is left as it is. The getter returns 0 when nothing is selected. For example,
		/// a node with TokenNodeID 0 and no token 0 shows no selection and still gives 0 back on
		/// OK.
		/// </summary>
		public int TokenID
		{
			set
			{
				foreach(TokenNode node in cmbToken.Items)
				{
					if (node.ID == value)
					{
						cmbToken.SelectedItem = node;
						break;
					}
				}
			}
			get
			{
				int ret = 0;
				if (cmbToken.SelectedItem != null)
				{
					ret = ((TokenNode)cmbToken.SelectedItem).ID;
				}
				return ret;
			}		
		}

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
        /// Any failure, such as int.Parse on an empty ID or an exception from Initialize, is
        /// swallowed and leaves the control uninitialised.
        /// </summary>
        public void InitProductGroups()
        {
            try
            {
                int recID = int.Parse(this.txtID.Text);
                this.ctlLinkedProductGroups.Initialize(m_AO, LinkedObjectsForProductGroups.TreeNodes, recID, ProductGroupTypes.AllProducts);
            }
            catch
            {
            }
        }

        #region Windows Form Designer generated code

        /// <summary>
        /// Sizes, positions and texts come from the form's resource file through ApplyResources;
        /// the six plain labels are local variables because no other code refers to them.
        /// </summary>
        private void InitializeComponent()
        {
            this.components = new System.ComponentModel.Container();
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(frmTreeNode));
            this.lblImageLocation = new System.Windows.Forms.Label();
            this.txtID = new System.Windows.Forms.TextBox();
            this.txtName = new System.Windows.Forms.TextBox();
            this.butOK = new System.Windows.Forms.Button();
            this.butCancel = new System.Windows.Forms.Button();
            this.txtOrder = new System.Windows.Forms.TextBox();
            this.cmbToken = new System.Windows.Forms.ComboBox();
            this.txtShortInfo = new System.Windows.Forms.TextBox();
            this.txtLongInfo = new System.Windows.Forms.TextBox();
            this.toolTip1 = new System.Windows.Forms.ToolTip(this.components);
            this.lblQuestionInfoLinkURL = new System.Windows.Forms.Label();
            this.lblQuestionInfoLinkIconURL = new System.Windows.Forms.Label();
            this.lblQuestionMarketingText = new System.Windows.Forms.Label();
            this.lblAnswerInfoLinkTooltipMessage = new System.Windows.Forms.Label();
            this.lblAnswerInfoLinkIconURL = new System.Windows.Forms.Label();
            this.lblAnswerInfoLinkURL = new System.Windows.Forms.Label();
            this.txtImageLocation = new System.Windows.Forms.TextBox();
            this.txtQuestionName = new System.Windows.Forms.TextBox();
            this.lblQuestionName = new System.Windows.Forms.Label();
            this.txtQuestionInfoLinkURL = new System.Windows.Forms.TextBox();
            this.txtQuestionInfoLinkIconURL = new System.Windows.Forms.TextBox();
            this.txtQuestionMarketingText = new System.Windows.Forms.TextBox();
            this.txtAnswerInfoLinkURL = new System.Windows.Forms.TextBox();
            this.txtAnswerInfoLinkToolTip = new System.Windows.Forms.TextBox();
            this.txtAnswerInfoLinkIconURL = new System.Windows.Forms.TextBox();
            this.gbxQuestionInfoLink = new System.Windows.Forms.GroupBox();
            this.tlpQuestionInfoLink = new System.Windows.Forms.TableLayoutPanel();
            this.gbxAnswerInfoLink = new System.Windows.Forms.GroupBox();
            this.tlpAnswerInfoLink = new System.Windows.Forms.TableLayoutPanel();
            this.tlpMain = new System.Windows.Forms.TableLayoutPanel();
            this.tlpQuestionInfo = new System.Windows.Forms.TableLayoutPanel();
            this.pnlMain = new System.Windows.Forms.Panel();
            this.ctlLinkedProductGroups = new WeltaRiaEditor.ProductGroups.ctlProductGroups();
            System.Windows.Forms.Label lblRecID = new System.Windows.Forms.Label();
            System.Windows.Forms.Label lblName = new System.Windows.Forms.Label();
            System.Windows.Forms.Label lblOrder = new System.Windows.Forms.Label();
            System.Windows.Forms.Label lblToken = new System.Windows.Forms.Label();
            System.Windows.Forms.Label lblShortInfo = new System.Windows.Forms.Label();
            System.Windows.Forms.Label lblLongInfo = new System.Windows.Forms.Label();
            this.gbxQuestionInfoLink.SuspendLayout();
            this.tlpQuestionInfoLink.SuspendLayout();
            this.gbxAnswerInfoLink.SuspendLayout();
            this.tlpAnswerInfoLink.SuspendLayout();
            this.tlpMain.SuspendLayout();
            this.tlpQuestionInfo.SuspendLayout();
            this.pnlMain.SuspendLayout();
            this.SuspendLayout();
            // 
            // lblRecID
            // 
            resources.ApplyResources(lblRecID, "lblRecID");
            lblRecID.Name = "lblRecID";
            this.toolTip1.SetToolTip(lblRecID, resources.GetString("lblRecID.ToolTip"));
            // 
            // lblName
            // 
            resources.ApplyResources(lblName, "lblName");
            lblName.Name = "lblName";
            this.toolTip1.SetToolTip(lblName, resources.GetString("lblName.ToolTip"));
            // 
            // lblOrder
            // 
            resources.ApplyResources(lblOrder, "lblOrder");
            lblOrder.Name = "lblOrder";
            this.toolTip1.SetToolTip(lblOrder, resources.GetString("lblOrder.ToolTip"));
            // 
            // lblToken
            // 
            resources.ApplyResources(lblToken, "lblToken");
            lblToken.Name = "lblToken";
            this.toolTip1.SetToolTip(lblToken, resources.GetString("lblToken.ToolTip"));
            // 
            // lblShortInfo
            // 
            resources.ApplyResources(lblShortInfo, "lblShortInfo");
            lblShortInfo.Name = "lblShortInfo";
            this.toolTip1.SetToolTip(lblShortInfo, resources.GetString("lblShortInfo.ToolTip"));
            // 
            // lblLongInfo
            // 
            resources.ApplyResources(lblLongInfo, "lblLongInfo");
            lblLongInfo.Name = "lblLongInfo";
            this.toolTip1.SetToolTip(lblLongInfo, resources.GetString("lblLongInfo.ToolTip"));
            // 
            // lblImageLocation
            // 
            resources.ApplyResources(this.lblImageLocation, "lblImageLocation");
            this.lblImageLocation.Name = "lblImageLocation";
            this.toolTip1.SetToolTip(this.lblImageLocation, resources.GetString("lblImageLocation.ToolTip"));
            // 
            // txtID
            // 
            resources.ApplyResources(this.txtID, "txtID");
            this.txtID.Cursor = System.Windows.Forms.Cursors.No;
            this.txtID.Name = "txtID";
            this.toolTip1.SetToolTip(this.txtID, resources.GetString("txtID.ToolTip"));
            // 
            // txtName
            // 
            resources.ApplyResources(this.txtName, "txtName");
            this.txtName.Name = "txtName";
            this.toolTip1.SetToolTip(this.txtName, resources.GetString("txtName.ToolTip"));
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
            this.butCancel.Click += new System.EventHandler(this.butCancel_Click);
            // 
            // txtOrder
            // 
            resources.ApplyResources(this.txtOrder, "txtOrder");
            this.txtOrder.Cursor = System.Windows.Forms.Cursors.IBeam;
            this.txtOrder.Name = "txtOrder";
            this.toolTip1.SetToolTip(this.txtOrder, resources.GetString("txtOrder.ToolTip"));
            // 
            // cmbToken
            // 
            resources.ApplyResources(this.cmbToken, "cmbToken");
            this.cmbToken.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            this.cmbToken.FormattingEnabled = true;
            this.cmbToken.Name = "cmbToken";
            this.toolTip1.SetToolTip(this.cmbToken, resources.GetString("cmbToken.ToolTip"));
            // 
            // txtShortInfo
            // 
            resources.ApplyResources(this.txtShortInfo, "txtShortInfo");
            this.txtShortInfo.Name = "txtShortInfo";
            this.toolTip1.SetToolTip(this.txtShortInfo, resources.GetString("txtShortInfo.ToolTip"));
            // 
            // txtLongInfo
            // 
            resources.ApplyResources(this.txtLongInfo, "txtLongInfo");
            this.txtLongInfo.Name = "txtLongInfo";
            this.toolTip1.SetToolTip(this.txtLongInfo, resources.GetString("txtLongInfo.ToolTip"));
            // 
            // lblQuestionInfoLinkURL
            // 
            resources.ApplyResources(this.lblQuestionInfoLinkURL, "lblQuestionInfoLinkURL");
            this.lblQuestionInfoLinkURL.Name = "lblQuestionInfoLinkURL";
            this.toolTip1.SetToolTip(this.lblQuestionInfoLinkURL, resources.GetString("lblQuestionInfoLinkURL.ToolTip"));
            // 
            // lblQuestionInfoLinkIconURL
            // 
            resources.ApplyResources(this.lblQuestionInfoLinkIconURL, "lblQuestionInfoLinkIconURL");
            this.lblQuestionInfoLinkIconURL.Name = "lblQuestionInfoLinkIconURL";
            this.toolTip1.SetToolTip(this.lblQuestionInfoLinkIconURL, resources.GetString("lblQuestionInfoLinkIconURL.ToolTip"));
            // 
            // lblQuestionMarketingText
            // 
            resources.ApplyResources(this.lblQuestionMarketingText, "lblQuestionMarketingText");
            this.lblQuestionMarketingText.Name = "lblQuestionMarketingText";
            this.toolTip1.SetToolTip(this.lblQuestionMarketingText, resources.GetString("lblQuestionMarketingText.ToolTip"));
            // 
            // lblAnswerInfoLinkTooltipMessage
            // 
            resources.ApplyResources(this.lblAnswerInfoLinkTooltipMessage, "lblAnswerInfoLinkTooltipMessage");
            this.lblAnswerInfoLinkTooltipMessage.Name = "lblAnswerInfoLinkTooltipMessage";
            this.toolTip1.SetToolTip(this.lblAnswerInfoLinkTooltipMessage, resources.GetString("lblAnswerInfoLinkTooltipMessage.ToolTip"));
            // 
            // lblAnswerInfoLinkIconURL
            // 
            resources.ApplyResources(this.lblAnswerInfoLinkIconURL, "lblAnswerInfoLinkIconURL");
            this.lblAnswerInfoLinkIconURL.Name = "lblAnswerInfoLinkIconURL";
            this.toolTip1.SetToolTip(this.lblAnswerInfoLinkIconURL, resources.GetString("lblAnswerInfoLinkIconURL.ToolTip"));
            // 
            // lblAnswerInfoLinkURL
            // 
            resources.ApplyResources(this.lblAnswerInfoLinkURL, "lblAnswerInfoLinkURL");
            this.lblAnswerInfoLinkURL.Name = "lblAnswerInfoLinkURL";
            this.toolTip1.SetToolTip(this.lblAnswerInfoLinkURL, resources.GetString("lblAnswerInfoLinkURL.ToolTip"));
            // 
            // txtImageLocation
            // 
            resources.ApplyResources(this.txtImageLocation, "txtImageLocation");
            this.txtImageLocation.Cursor = System.Windows.Forms.Cursors.IBeam;
            this.txtImageLocation.Name = "txtImageLocation";
            this.toolTip1.SetToolTip(this.txtImageLocation, resources.GetString("txtImageLocation.ToolTip"));
            // 
            // txtQuestionName
            // 
            resources.ApplyResources(this.txtQuestionName, "txtQuestionName");
            this.txtQuestionName.Cursor = System.Windows.Forms.Cursors.IBeam;
            this.txtQuestionName.Name = "txtQuestionName";
            this.toolTip1.SetToolTip(this.txtQuestionName, resources.GetString("txtQuestionName.ToolTip"));
            // 
            // lblQuestionName
            // 
            resources.ApplyResources(this.lblQuestionName, "lblQuestionName");
            this.lblQuestionName.Name = "lblQuestionName";
            this.toolTip1.SetToolTip(this.lblQuestionName, resources.GetString("lblQuestionName.ToolTip"));
            // 
            // txtQuestionInfoLinkURL
            // 
            resources.ApplyResources(this.txtQuestionInfoLinkURL, "txtQuestionInfoLinkURL");
            this.txtQuestionInfoLinkURL.Cursor = System.Windows.Forms.Cursors.IBeam;
            this.txtQuestionInfoLinkURL.Name = "txtQuestionInfoLinkURL";
            this.toolTip1.SetToolTip(this.txtQuestionInfoLinkURL, resources.GetString("txtQuestionInfoLinkURL.ToolTip"));
            // 
            // txtQuestionInfoLinkIconURL
            // 
            resources.ApplyResources(this.txtQuestionInfoLinkIconURL, "txtQuestionInfoLinkIconURL");
            this.txtQuestionInfoLinkIconURL.Cursor = System.Windows.Forms.Cursors.IBeam;
            this.txtQuestionInfoLinkIconURL.Name = "txtQuestionInfoLinkIconURL";
            this.toolTip1.SetToolTip(this.txtQuestionInfoLinkIconURL, resources.GetString("txtQuestionInfoLinkIconURL.ToolTip"));
            // 
            // txtQuestionMarketingText
            // 
            resources.ApplyResources(this.txtQuestionMarketingText, "txtQuestionMarketingText");
            this.txtQuestionMarketingText.Cursor = System.Windows.Forms.Cursors.IBeam;
            this.txtQuestionMarketingText.Name = "txtQuestionMarketingText";
            this.toolTip1.SetToolTip(this.txtQuestionMarketingText, resources.GetString("txtQuestionMarketingText.ToolTip"));
            // 
            // txtAnswerInfoLinkURL
            // 
            resources.ApplyResources(this.txtAnswerInfoLinkURL, "txtAnswerInfoLinkURL");
            this.txtAnswerInfoLinkURL.Cursor = System.Windows.Forms.Cursors.IBeam;
            this.txtAnswerInfoLinkURL.Name = "txtAnswerInfoLinkURL";
            this.toolTip1.SetToolTip(this.txtAnswerInfoLinkURL, resources.GetString("txtAnswerInfoLinkURL.ToolTip"));
            // 
            // txtAnswerInfoLinkToolTip
            // 
            resources.ApplyResources(this.txtAnswerInfoLinkToolTip, "txtAnswerInfoLinkToolTip");
            this.txtAnswerInfoLinkToolTip.Cursor = System.Windows.Forms.Cursors.IBeam;
            this.txtAnswerInfoLinkToolTip.Name = "txtAnswerInfoLinkToolTip";
            this.toolTip1.SetToolTip(this.txtAnswerInfoLinkToolTip, resources.GetString("txtAnswerInfoLinkToolTip.ToolTip"));
            // 
            // txtAnswerInfoLinkIconURL
            // 
            resources.ApplyResources(this.txtAnswerInfoLinkIconURL, "txtAnswerInfoLinkIconURL");
            this.txtAnswerInfoLinkIconURL.Cursor = System.Windows.Forms.Cursors.IBeam;
            this.txtAnswerInfoLinkIconURL.Name = "txtAnswerInfoLinkIconURL";
            this.toolTip1.SetToolTip(this.txtAnswerInfoLinkIconURL, resources.GetString("txtAnswerInfoLinkIconURL.ToolTip"));
            // 
            // gbxQuestionInfoLink
            // 
            resources.ApplyResources(this.gbxQuestionInfoLink, "gbxQuestionInfoLink");
            this.gbxQuestionInfoLink.Controls.Add(this.tlpQuestionInfoLink);
            this.gbxQuestionInfoLink.Name = "gbxQuestionInfoLink";
            this.gbxQuestionInfoLink.TabStop = false;
            // 
            // tlpQuestionInfoLink
            // 
            resources.ApplyResources(this.tlpQuestionInfoLink, "tlpQuestionInfoLink");
            this.tlpQuestionInfoLink.Controls.Add(this.txtQuestionInfoLinkIconURL, 1, 1);
            this.tlpQuestionInfoLink.Controls.Add(this.lblQuestionInfoLinkIconURL, 0, 1);
            this.tlpQuestionInfoLink.Controls.Add(this.lblQuestionInfoLinkURL, 0, 0);
            this.tlpQuestionInfoLink.Controls.Add(this.txtQuestionInfoLinkURL, 1, 0);
            this.tlpQuestionInfoLink.Name = "tlpQuestionInfoLink";
            // 
            // gbxAnswerInfoLink
            // 
            resources.ApplyResources(this.gbxAnswerInfoLink, "gbxAnswerInfoLink");
            this.gbxAnswerInfoLink.Controls.Add(this.tlpAnswerInfoLink);
            this.gbxAnswerInfoLink.Name = "gbxAnswerInfoLink";
            this.gbxAnswerInfoLink.TabStop = false;
            // 
            // tlpAnswerInfoLink
            // 
            resources.ApplyResources(this.tlpAnswerInfoLink, "tlpAnswerInfoLink");
            this.tlpAnswerInfoLink.Controls.Add(this.lblAnswerInfoLinkURL, 0, 0);
            this.tlpAnswerInfoLink.Controls.Add(this.txtAnswerInfoLinkToolTip, 1, 2);
            this.tlpAnswerInfoLink.Controls.Add(this.lblAnswerInfoLinkTooltipMessage, 0, 2);
            this.tlpAnswerInfoLink.Controls.Add(this.txtAnswerInfoLinkURL, 1, 0);
            this.tlpAnswerInfoLink.Controls.Add(this.lblAnswerInfoLinkIconURL, 0, 1);
            this.tlpAnswerInfoLink.Controls.Add(this.txtAnswerInfoLinkIconURL, 1, 1);
            this.tlpAnswerInfoLink.Name = "tlpAnswerInfoLink";
            // 
            // tlpMain
            // 
            resources.ApplyResources(this.tlpMain, "tlpMain");
            this.tlpMain.Controls.Add(lblRecID, 0, 0);
            this.tlpMain.Controls.Add(this.txtID, 1, 0);
            this.tlpMain.Controls.Add(lblName, 0, 1);
            this.tlpMain.Controls.Add(this.txtName, 1, 1);
            this.tlpMain.Controls.Add(lblOrder, 0, 2);
            this.tlpMain.Controls.Add(this.txtOrder, 1, 2);
            this.tlpMain.Controls.Add(lblToken, 0, 3);
            this.tlpMain.Controls.Add(this.txtImageLocation, 1, 4);
            this.tlpMain.Controls.Add(this.cmbToken, 1, 3);
            this.tlpMain.Controls.Add(this.lblImageLocation, 0, 4);
            this.tlpMain.Name = "tlpMain";
            // 
            // tlpQuestionInfo
            // 
            resources.ApplyResources(this.tlpQuestionInfo, "tlpQuestionInfo");
            this.tlpQuestionInfo.Controls.Add(this.lblQuestionName, 0, 0);
            this.tlpQuestionInfo.Controls.Add(this.txtQuestionName, 1, 0);
            this.tlpQuestionInfo.Controls.Add(this.lblQuestionMarketingText, 0, 1);
            this.tlpQuestionInfo.Controls.Add(this.txtQuestionMarketingText, 1, 1);
            this.tlpQuestionInfo.Name = "tlpQuestionInfo";
            // 
            // pnlMain
            // 
            resources.ApplyResources(this.pnlMain, "pnlMain");
            this.pnlMain.Controls.Add(this.tlpQuestionInfo);
            this.pnlMain.Controls.Add(this.tlpMain);
            this.pnlMain.Name = "pnlMain";
            // 
            // ctlLinkedProductGroups
            // 
            resources.ApplyResources(this.ctlLinkedProductGroups, "ctlLinkedProductGroups");
            this.ctlLinkedProductGroups.Name = "ctlLinkedProductGroups";
            // 
            // frmTreeNode
            // 
            resources.ApplyResources(this, "$this");
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.CancelButton = this.butCancel;
            this.Controls.Add(this.pnlMain);
            this.Controls.Add(this.gbxAnswerInfoLink);
            this.Controls.Add(this.gbxQuestionInfoLink);
            this.Controls.Add(this.txtLongInfo);
            this.Controls.Add(lblLongInfo);
            this.Controls.Add(this.txtShortInfo);
            this.Controls.Add(lblShortInfo);
            this.Controls.Add(this.ctlLinkedProductGroups);
            this.Controls.Add(this.butCancel);
            this.Controls.Add(this.butOK);
            this.MaximizeBox = false;
            this.MinimizeBox = false;
            this.Name = "frmTreeNode";
            this.ShowInTaskbar = false;
            this.Load += new System.EventHandler(this.frmTreeNode_Load);
            this.gbxQuestionInfoLink.ResumeLayout(false);
            this.gbxQuestionInfoLink.PerformLayout();
            this.tlpQuestionInfoLink.ResumeLayout(false);
            this.tlpQuestionInfoLink.PerformLayout();
            this.gbxAnswerInfoLink.ResumeLayout(false);
            this.gbxAnswerInfoLink.PerformLayout();
            this.tlpAnswerInfoLink.ResumeLayout(false);
            this.tlpAnswerInfoLink.PerformLayout();
            this.tlpMain.ResumeLayout(false);
            this.tlpMain.PerformLayout();
            this.tlpQuestionInfo.ResumeLayout(false);
            this.tlpQuestionInfo.PerformLayout();
            this.pnlMain.ResumeLayout(false);
            this.pnlMain.PerformLayout();
            this.ResumeLayout(false);
            this.PerformLayout();

        }
        #endregion

        /// <summary>
        /// Setting DialogResult closes the modal dialog; the button's designer DialogResult and the
        /// form's CancelButton give the same result.
        /// </summary>
        private void butCancel_Click(object sender, System.EventArgs e)
        {
            this.DialogResult = DialogResult.Cancel;
        }

        /// <summary>
        /// The name must be non-empty and the order must parse as an integer: "12" passes, while ""
        /// or "abc" shows a message and keeps the dialog open with the node unchanged.
        /// </summary>
        private void butOK_Click(object sender, System.EventArgs e)
        {
            if (txtName.Text != "")
            {
                int nOrder;
                if ((txtOrder.Text.Length == 0) || (!Int32.TryParse(txtOrder.Text, out nOrder)))
                {
                    MessageBox.Show(this, Strings.EnterValueForOrderField, this.Text);
                    return;
                }

                // From here on the node holds the edited values, even if the dialog later stays
                // open after a product-group save error.
                m_Node.Name = txtName.Text;
                m_Node.TreeOrder = nOrder;
                m_Node.TokenNodeID = TokenID;
				m_Node.ShortInfo = this.txtShortInfo.Text;
				m_Node.LongInfo = this.txtLongInfo.Text;
				m_Node.ImageLocation = this.txtImageLocation.Text;
                m_Node.QuestionName = this.txtQuestionName.Text;
                m_Node.QuestionInfoLinkURL = this.txtQuestionInfoLinkURL.Text;
                m_Node.QuestionInfoLinkIconURL = this.txtQuestionInfoLinkIconURL.Text;
                m_Node.QuestionMarketingText = this.txtQuestionMarketingText.Text;
                m_Node.AnswerInfoLinkURL = this.txtAnswerInfoLinkURL.Text;
                m_Node.AnswerInfoLinkIconURL = this.txtAnswerInfoLinkIconURL.Text;
                m_Node.AnswerInfoLinkToolTipMessage = this.txtAnswerInfoLinkToolTip.Text;

                // Only existing records have product groups to save. If saving fails, Yes closes
                // the dialog with OK anyway and No keeps it open for another try.
                if (m_Node.RecordExists)
                {
                    if (this.ctlLinkedProductGroups.SaveData())
                    {
                        this.DialogResult = DialogResult.OK;
                    }
                    else
                    {
                        DialogResult dlgRslt = MessageBox.Show(this, Strings.ErrorSavingProductGroup, this.Text, MessageBoxButtons.YesNo, MessageBoxIcon.Error);
                        if (dlgRslt == DialogResult.Yes)
                        {
                            this.DialogResult = DialogResult.OK;
                        }
                    }
                }
                else
                {
                    // A new node has no record, so its product groups are not saved and the dialog
                    // simply closes with OK.
                    this.DialogResult = DialogResult.OK;
                }
            }
            else
            {
                MessageBox.Show(this, TemplatesLogicCore.Strings.TheNameIsRequired, this.Text);
            }

        }

        private void frmTreeNode_Load(object sender, EventArgs e)
        {

        }


    }
}
