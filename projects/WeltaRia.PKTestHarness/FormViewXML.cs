/*
 * A Windows Forms dialog that shows one data string on tabbed pages: an XML view, a raw-data view
 * and a multilevel BOM viewer page. The constructor builds the controls, sets up caption-bar help,
 * drops the BOM page when it is not wanted, and passes the same string to both the raw and XML
 * views. If the XML view reports a failed initialization, the raw page is selected instead.
 * InitializeMultiViewer feeds the BOM viewer separately, and Data reads back the raw view's
 * content. The form disposes itself when it closes.
 */
using System;
using System.Collections.Generic;
using System.Windows.Forms;
using System.Drawing;

namespace WeltaRia.PKTestHarness
{
	/// <summary>
	/// Summary description for FormViewXML.
	/// </summary>
	internal class FormViewXML : Form
	{
        /// <summary>
        /// Created in the constructor rather than by the designer, so it is not held in components.
        /// </summary>
        private HelpProvider hpHelpProvider;
        private const string HELP_FILE_NAME = "BrabeRen.chm";
        private const string HELP_FILE_TOPIC = "BrabeRen/Intro_to_BrabeRen/Introduction_to_BrabeRen.htm";
		private ViewXmlControl viewXmlControl1;
		private ViewRawData viewRawData1;
        private TormeVex.MultilevelBomViewerControl multilevelBomViewerControl1;
		private System.Windows.Forms.TabControl tabControl1;
		private System.Windows.Forms.TabPage tabPageXML;
		private System.Windows.Forms.TabPage tabPageRawData;
		private TabPage tabPageTreeView;

		/// <summary>
		/// Required designer variable.
		/// </summary>
		private System.ComponentModel.Container components = null;

		/// <summary>
		/// Constructor to pop up form with input of a data string. The form
		/// can tell from the contents of the string whether the data should
		/// be interpreted as XML or just as a string.
		/// </summary>

		public FormViewXML(String displaydata, bool ShowBOMViewer , System.Drawing.Icon AppIcon)
		{
			//
			// Required for Win Form Designer support
			//
			InitializeComponent();

            // Help processing
            hpHelpProvider = new HelpProvider();
            this.HelpButton = true; // Add a help button to the caption bar
            hpHelpProvider.HelpNamespace = HELP_FILE_NAME;
            // Under the Topic navigator the keyword is read as a page path inside the help file,
            // shown on F1 or from the caption help button.
            hpHelpProvider.SetHelpKeyword(this, HELP_FILE_TOPIC);
            hpHelpProvider.SetHelpNavigator(this, HelpNavigator.Topic);
            hpHelpProvider.SetShowHelp(this, true);

            if (AppIcon != null)
            {
                this.Icon = AppIcon;
            }

            // The BOM page is removed but its control is still created and can still be
            // initialized.
            if (false == ShowBOMViewer)
            {                
                // Index 2 is the BOM page because InitializeComponent adds the pages in the order
                // XML, raw, BOM.
                this.tabControl1.TabPages.RemoveAt(2);                
            }

		    
            // Both views get the same string, so the raw page at index 1 can serve as the fallback
            // when XML parsing fails.
            viewRawData1.Initialize(displaydata);
			viewXmlControl1.Initialize(displaydata);
			// if initialization of the xml control fails, bring up the raw data control
			if (viewXmlControl1.InitializedSuccessfully == false)
				this.tabControl1.SelectedIndex = 1;
		}

        public void InitializeMultiViewer( List<TormeVex.MultilevelBomWrapper> wrappers, bool edit, string schedulerConnString, bool internalUser)
        {
                  // The four arguments are passed straight into the viewer's parameter object
                  // without being checked.
                  multilevelBomViewerControl1.Initialize(new TormeVex.MultiLevelBomViewerParameters()
                                                               {
                                                                    Wrappers = wrappers, 
                                                                    Editable = edit, 
                                                                    SchedulerConnectionString = schedulerConnString,
                                                                    InternalUser = internalUser
                                                               });
			
		}

		/// <summary>
		/// Clean up any resources being used.
		/// </summary>
		protected override void Dispose( bool disposing )
		{
			if( disposing )
			{
                viewXmlControl1.Dispose();
				if (components != null) 
				{
					components.Dispose();
				}
			}
			base.Dispose( disposing );
		}


        /// <summary>
        /// Returns the raw view's content, not the XML view's, and must be read before the form
        /// closes.
        /// </summary>
        public string Data
        {
            get
            {
                return viewRawData1.Data;
            }
        }


		#region Windows Form Designer generated code
		/// <summary>
		/// Required method for Designer support - do not modify
		/// the contents of this method with the code editor.
		/// </summary>
		private void InitializeComponent()
		{
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(FormViewXML));
            this.multilevelBomViewerControl1 = new TormeVex.MultilevelBomViewerControl();
            this.tabControl1 = new System.Windows.Forms.TabControl();
            this.tabPageXML = new System.Windows.Forms.TabPage();
            this.viewXmlControl1 = new ViewXmlControl();
            this.tabPageRawData = new System.Windows.Forms.TabPage();
            this.viewRawData1 = new ViewRawData();
            this.tabPageTreeView = new System.Windows.Forms.TabPage();
            this.tabControl1.SuspendLayout();
            this.tabPageXML.SuspendLayout();
            this.tabPageRawData.SuspendLayout();
            this.tabPageTreeView.SuspendLayout();
            this.SuspendLayout();
            // 
            // multilevelBomViewerControl1
            // 
            resources.ApplyResources(this.multilevelBomViewerControl1, "multilevelBomViewerControl1");
            this.multilevelBomViewerControl1.isEditable = false;
            this.multilevelBomViewerControl1.Name = "multilevelBomViewerControl1";
            this.multilevelBomViewerControl1.newXML = null;
            // 
            // tabControl1
            // 
            this.tabControl1.Controls.Add(this.tabPageXML);
            this.tabControl1.Controls.Add(this.tabPageRawData);
            this.tabControl1.Controls.Add(this.tabPageTreeView);
            resources.ApplyResources(this.tabControl1, "tabControl1");
            this.tabControl1.Name = "tabControl1";
            this.tabControl1.SelectedIndex = 0;
            // 
            // tabPageXML
            // 
            this.tabPageXML.Controls.Add(this.viewXmlControl1);
            resources.ApplyResources(this.tabPageXML, "tabPageXML");
            this.tabPageXML.Name = "tabPageXML";
            this.tabPageXML.UseVisualStyleBackColor = true;
            // 
            // viewXmlControl1
            // 
            resources.ApplyResources(this.viewXmlControl1, "viewXmlControl1");
            this.viewXmlControl1.Name = "viewXmlControl1";
            // 
            // tabPageRawData
            // 
            this.tabPageRawData.Controls.Add(this.viewRawData1);
            resources.ApplyResources(this.tabPageRawData, "tabPageRawData");
            this.tabPageRawData.Name = "tabPageRawData";
            this.tabPageRawData.UseVisualStyleBackColor = true;
            // 
            // viewRawData1
            // 
            resources.ApplyResources(this.viewRawData1, "viewRawData1");
            this.viewRawData1.Name = "viewRawData1";
            // 
            // tabPageTreeView
            // 
            this.tabPageTreeView.Controls.Add(this.multilevelBomViewerControl1);
            resources.ApplyResources(this.tabPageTreeView, "tabPageTreeView");
            this.tabPageTreeView.Name = "tabPageTreeView";
            this.tabPageTreeView.UseVisualStyleBackColor = true;
            // 
            // FormViewXML
            // 
            resources.ApplyResources(this, "$this");
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.Controls.Add(this.tabControl1);
            this.Name = "FormViewXML";
            this.FormClosed += new System.Windows.Forms.FormClosedEventHandler(this.FormViewXmlDocument_FormClosed);
            this.tabControl1.ResumeLayout(false);
            this.tabPageXML.ResumeLayout(false);
            this.tabPageRawData.ResumeLayout(false);
            this.tabPageTreeView.ResumeLayout(false);
            this.ResumeLayout(false);

		}
		#endregion

		private void FormViewXmlDocument_FormClosed(object sender, System.Windows.Forms.FormClosedEventArgs e)
		{
	
            // Disposing from FormClosed means the controls are gone once the form closes, so read
            // Data before closing.
            Dispose(true);
		}
	}
}
