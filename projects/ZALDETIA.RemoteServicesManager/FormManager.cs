/*
 * Hosts the remote service panels in one tabbed window. The constructor wires F1 help to a topic
 * in a compiled help file, stores the loader and application object, then builds the tabs. Each
 * loaded panel is shown only if the current user passes its security setting; it then fills the
 * form, gets a tab named after it, and loads its data.
 */
using System.Drawing;
using System.ComponentModel;
using System.Windows.Forms;
using ZALDETIA.ApplicationObject;

namespace ZALDETIA.RemoteServicesManager
{
	public class FormManager : System.Windows.Forms.Form
	{
		private const string HELP_FILE_NAME = "BrabeRen.chm";
		private const string HELP_FILE_TOPIC = @"BrabeRen/The_Tools_Menu/The_Tools_Menu.htm";
		private System.Windows.Forms.HelpProvider hpHelpProvider;
		private ZALDETIA.ApplicationObject.clsApplicationObject oAppObject;
		private RemoteServicesClient oRemoteServices;
		private ActiproSoftware.Controls.TabStripPanel tabStripPanel1;
		private System.ComponentModel.Container components = null;

		public FormManager(System.Drawing.Icon icon, RemoteServicesClient remoteServices, ZALDETIA.ApplicationObject.clsApplicationObject AppObject)
		{
			InitializeComponent();
			// F1 or the help button opens the given topic inside the .chm file named as the help
			// namespace.
			this.hpHelpProvider = new System.Windows.Forms.HelpProvider();
			this.HelpButton = true;
			this.hpHelpProvider.HelpNamespace = FormManager.HELP_FILE_NAME;
			this.hpHelpProvider.SetHelpKeyword(this, FormManager.HELP_FILE_TOPIC);
            this.hpHelpProvider.SetHelpNavigator(this, HelpNavigator.Topic);
            this.hpHelpProvider.SetShowHelp(this, true);
		
			oRemoteServices = remoteServices;
			Icon = icon;
			oAppObject = AppObject;
			LoadControls();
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

		#region Windows Form Designer generated code
		/// <summary>
		/// Required method for Designer support - do not modify
		/// the contents of this method with the code editor.
		/// </summary>
		private void InitializeComponent() {
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(FormManager));
            this.tabStripPanel1 = new ActiproSoftware.Controls.TabStripPanel();
            this.SuspendLayout();
            // 
            // tabStripPanel1
            // 
            resources.ApplyResources(this.tabStripPanel1, "tabStripPanel1");
            this.tabStripPanel1.Name = "tabStripPanel1";
            // 
            // FormManager
            // 
            resources.ApplyResources(this, "$this");
            this.Controls.Add(this.tabStripPanel1);
            this.Name = "FormManager";
            this.ResumeLayout(false);
        }
		#endregion

		private void LoadControls()
		{
			bool firstControl = true;
			foreach(IRemoteServiceClientControl oControl in oRemoteServices.RemoteServiceObjects)
			{
				// A panel the user may not see gets no tab, and its RefreshData is never called.
				if(oAppObject.User.ValidateSecurity(oControl.VisibleSecuritySetting))
				{
					// Every configured control must be a UserControl; any other type throws an
					// InvalidCastException here.
					UserControl tmpControl = (UserControl)oControl;
				    SuspendLayout();
					tmpControl.Anchor = ((AnchorStyles.Top | AnchorStyles.Bottom)
						| AnchorStyles.Left)
						| AnchorStyles.Right;
					tmpControl.Location = Location;
					tmpControl.Size = Size;
					tmpControl.Name = oControl.DisplayName;
					tmpControl.TabIndex = 0;
					tmpControl.Dock = DockStyle.Fill;
					// Only the first permitted panel starts visible, so the window opens on that
					// tab.
					if(firstControl)
					{
						tmpControl.Visible = true;
						firstControl = false;
					}
					else
					{
						tmpControl.Visible = false;
					}
					ResumeLayout(true);
					this.Controls.AddRange(new Control[] {tmpControl});
					ActiproSoftware.Controls.TabStripPanelItem tabItem = new ActiproSoftware.Controls.TabStripPanelItem(oControl.DisplayName,-1,null,tmpControl);
					this.tabStripPanel1.Items.Add(tabItem);
					// Raising the panel in z-order keeps it above the other controls on the form.
					tmpControl.BringToFront();
					// Data loads only after the panel is placed on the form and tab.
					oControl.RefreshData();
				}
			}
		}
	}
}
