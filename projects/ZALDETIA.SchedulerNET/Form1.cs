/*
 * Hosts a purchase order control in a window with help wired up, and fills in data access settings
 * from an XML file when the form loads. On load, LoadConfig parses the file and walks every node
 * through ProcessTree and ProcessNode, which copy known attributes into the connection string and
 * data access type fields. InitializeDataAccess then reads those fields to choose and set up the
 * data access object. That object is then passed into two PurchasedPart objects built with fixed
 * values.
 */
using System;
using System.Drawing;
using System.Collections;
using System.ComponentModel;
using System.Windows.Forms;
using System.IO;
using System.Xml;

namespace ZALDETIA.SchedulerNET
{
	// ------------------------------------------------------------------------------
	/// <summary>
	/// Summary description for Form1.
	/// </summary>
	public class Form1 : System.Windows.Forms.Form
	{
		private const string HELP_FILE_NAME = @"CalnoVio.chm";
		private const string HELP_FILE_TOPIC = @"CalnoVio/Intro_to_CalnoVio/Introduction_to_CalnoVio.htm";
		// ------------------------------------------------------------------------------
		private HelpProvider hpHelpProvider;
		// ------------------------------------------------------------------------------
		private PurchaseOrderControl purchaseOrderControl1;
		/// <summary>data access object</summary>
		private BaseDataAccess m_oDA;
		private string m_sDataAccess;
		private string m_sSchedulerConnectionString;
		private string m_sBraberenConnectionString;
		private string m_sParadigmPlusConnectionString;
		private string m_sFENMEROConnectionString;

		/// <summary>
		/// Required designer variable.
		/// </summary>
		private System.ComponentModel.Container components = null;
		// ------------------------------------------------------------------------------
		public Form1()
		{
			InitializeComponent();
			// Pressing help on this form opens the topic path in HELP_FILE_TOPIC inside the help
			// file named by HelpNamespace, because the navigator is set to Topic.
			hpHelpProvider = new HelpProvider();
			this.HelpButton = true;
			hpHelpProvider.HelpNamespace  = HELP_FILE_NAME;
			hpHelpProvider.SetHelpKeyword(this, HELP_FILE_TOPIC);
			hpHelpProvider.SetHelpNavigator(this, HelpNavigator.Topic);
			hpHelpProvider.SetShowHelp(this,true);
		}
		// ------------------------------------------------------------------------------
		/// <summary>
		/// Clean up any resources being used.
		/// </summary>
		protected override void Dispose( bool disposing )
		{
			// Owned components are released only when disposing is true, not during finalization.
			if( disposing )
			{
				if (components != null) 
				{
					components.Dispose();
				}
			}
			base.Dispose( disposing );
		}
		// ------------------------------------------------------------------------------
		#region Windows Form Designer generated code
		/// <summary>
		/// Required method for Designer support - do not modify
		/// the contents of this method with the code editor.
		/// </summary>
		private void InitializeComponent()
		{
			System.Resources.ResourceManager resources = new System.Resources.ResourceManager(typeof(Form1));
			this.purchaseOrderControl1 = new PurchaseOrderControl();
			this.SuspendLayout();
			// 
			// purchaseOrderControl1
			// 
			this.purchaseOrderControl1.Dock = System.Windows.Forms.DockStyle.Fill;
			this.purchaseOrderControl1.Name = "purchaseOrderControl1";
			this.purchaseOrderControl1.Size = new System.Drawing.Size(672, 494);
			this.purchaseOrderControl1.TabIndex = 0;
			this.purchaseOrderControl1.Load += new System.EventHandler(this.purchaseOrderControl1_Load);
			// 
			// Form1
			// 
			this.AutoScaleBaseSize = new System.Drawing.Size(5, 13);
			this.ClientSize = new System.Drawing.Size(672, 494);
			this.Controls.AddRange(new System.Windows.Forms.Control[] {
																		  this.purchaseOrderControl1});
			this.Icon = ((System.Drawing.Icon)(resources.GetObject("$this.Icon")));
			this.Name = "Form1";
			this.Text = "Form1";
			this.Load += new System.EventHandler(this.Form1_Load);
			this.ResumeLayout(false);

		}
		#endregion
		// ------------------------------------------------------------------------------

		private void Form1_Load(object sender, System.EventArgs e)
		{
			// LoadConfig must run first, because InitializeDataAccess reads the fields it fills;
			// any attribute absent from the file leaves its field null.
			LoadConfig();
			InitializeDataAccess();
			ArrayList oPurchasedParts = new ArrayList();
			PurchasedPart oPart;

			// Parsing through Guid and calling ToString stores the lowercase form without braces,
			// so this becomes "5f1366c2-a955-4bcb-96d9-00199b0b5590".
			oPart = new PurchasedPart( m_oDA );
			oPart.PartSequenceID = new System.Guid("{5F1366C2-A955-4BCB-96D9-00199B0B5590}").ToString();
			oPart.PartID = new System.Guid("{7ACD0C57-3095-4903-B852-DE6F4D0F0EE7}").ToString();
			oPart.PartNumber = "L21";
			oPart.Cost = 45.21;
			oPart.Quantity = 1;
			oPart.Description = "This is the first purchased part";
			// Each part gets the data access object twice, once in its constructor and again here
			// with an empty string.
			oPart.Initialize( m_oDA, string.Empty );
			oPurchasedParts.Add( oPart );

			oPart = new PurchasedPart( m_oDA );
			oPart.PartSequenceID = new System.Guid("{2566CEE2-5922-45AA-88A0-008CCC4FB800}").ToString();
			oPart.PartID = new System.Guid("{0A670894-475A-438E-8E12-8A8D317EBC09}").ToString();
			oPart.PartNumber = "X15";
			oPart.Cost = 1548.11;
			oPart.Quantity = 4;
			oPart.Description = "This is the second purchased part";
			oPart.Initialize( m_oDA, string.Empty );
			oPurchasedParts.Add( oPart );
		}

		private void InitializeDataAccess()
		{
			string oTag = m_sDataAccess;
			// Only the exact value "ZENDETO" selects ZENDETODataAccess. Any other value, including a
			// missing DataAccessType (null), falls back to BaseDataAccess.
			switch(oTag)
			{
				case "ZENDETO":
					m_oDA = new ZENDETODataAccess(); 
					break;
				default:
					m_oDA = new BaseDataAccess();
					break;    
					
			}
			// A freshly constructed SchedulerConfiguration is passed, along with Guid.Empty and
			// null.
			SchedulerConfiguration oConfigInfo = new SchedulerConfiguration();
			
			
			// Argument order differs from the field declarations: Braberen comes first and FENMERO
			// comes last.
			m_oDA.Initialize( m_sBraberenConnectionString, 
				m_sSchedulerConnectionString, 
				m_sParadigmPlusConnectionString,
				Guid.Empty ,
				oConfigInfo,				
				null,
				m_sFENMEROConnectionString);
		}
		
		private void LoadConfig()
		{
			string oConfigFile = @"C:\\Projects\\Zaldetia\\Calnovio\\Purchasing\\config.xml";
			string oConfigText;

			// The whole file is read into memory before parsing; a missing file makes the
			// constructor throw.
			StreamReader sr = new StreamReader(oConfigFile);
			oConfigText = sr.ReadToEnd();
			sr.Close();

			XmlDocument oDoc = new XmlDocument();
			// A null resolver stops the parser from fetching external DTDs or entities.
			oDoc.XmlResolver = null;
			oDoc.LoadXml(oConfigText);
			this.ProcessTree(oDoc.DocumentElement);																			  
		}

		/// <summary>
		/// Walks the tree depth first, handling each node before its children and siblings in
		/// document order. If an attribute name appears on several elements, the last one visited
		/// wins: a DataAccessType on a child element overrides the same attribute on its parent.
		/// </summary>
		private void ProcessTree(XmlNode node)
		{
			if (node!=null)
			{
				ProcessNode(node);
			}
			if (node.HasChildNodes)
			{
				for (node=node.FirstChild;node!=null;node=node.NextSibling)
					ProcessTree(node);
			}
		}

		private void ProcessNode(XmlNode node)
		{
			// Only element nodes carry attributes here. Names are matched case-sensitively, and
			// unrecognised attributes are ignored.
			if (XmlNodeType.Element == node.NodeType)
			{
				XmlNamedNodeMap attributes = node.Attributes;
				foreach(XmlNode n in attributes)
				{
					switch(n.Name)
					{
						case "SchedulerConnectionString":
							m_sSchedulerConnectionString = n.Value;
							break;
						case "ParadigmPlusConnectionString":
							m_sParadigmPlusConnectionString = n.Value;
							break;
						case "BraberenConnectionString":
							m_sBraberenConnectionString = n.Value;
							break;
						case "FENMEROConnectionString":
							m_sFENMEROConnectionString = n.Value;
							break;
						case "DataAccessType":
							m_sDataAccess = n.Value;
							break;
					}
				}
			}
		}

		/// <summary>
		/// Nothing runs when the hosted control loads.
		/// </summary>
		private void purchaseOrderControl1_Load(object sender, System.EventArgs e)
		{
		
		}

	}
}
