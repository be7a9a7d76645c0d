using System;
using System.Windows.Forms;
using WeltaRiaEditor;
using ZALDETIA.BOMGenerator.Logic;

namespace ZALDETIA.BOMGenerator.GUI
{
    /// <summary>
    /// The BOM Generator's main window (its start opens it with the editor's app object and the
    /// helper set to the chosen brand): it loads the brand's BOM tables into the helper and opens
    /// the tool's views on them, the grid of BOM items by product (frmGridView), the preview
    /// of a base unit's BOM (frmPreview), the search and replace over BOM rules and lookup
    /// tables (frmSearchReplace) and the BOM range tables (FormEditRangeLookups).
    /// </summary>
    public class frmMain : Form
    {
        private readonly EditorAppObject m_oAppObject;
        private readonly AdvancedHelperClass AHC;
        private readonly MenuStrip mnuMain = new MenuStrip();

        public frmMain(EditorAppObject appObject, AdvancedHelperClass helper)
        {
            m_oAppObject = appObject;
            AHC = helper;
            Text = Resources.Strings.ApplicationName;
            Width = 900;
            Height = 600;
            IsMdiContainer = true;
            if (AHC.AppIcon != null)
            {
                Icon = AHC.AppIcon;
            }

            ToolStripMenuItem mnuFile = new ToolStripMenuItem("&File");
            mnuFile.DropDownItems.Add("&Reload BOM Data", null, (s, e) => LoadBOMData());
            mnuFile.DropDownItems.Add("E&xit", null, (s, e) => Close());
            ToolStripMenuItem mnuView = new ToolStripMenuItem("&View");
            mnuView.DropDownItems.Add("&Grid View", null, (s, e) => ShowView(new frmGridView(AHC, m_oAppObject)));
            mnuView.DropDownItems.Add("&Preview", null, (s, e) => ShowView(new frmPreview(AHC)));
            mnuView.DropDownItems.Add("&Search and Replace", null, (s, e) => ShowView(new frmSearchReplace(m_oAppObject)));
            mnuView.DropDownItems.Add("&Range Lookups", null, (s, e) => ShowView(RangeLookups()));
            mnuMain.Items.Add(mnuFile);
            mnuMain.Items.Add(mnuView);
            MainMenuStrip = mnuMain;
            Controls.Add(mnuMain);
            Load += (s, e) => { if (!LoadBOMData()) Close(); };
        }

        /// <summary>Fills the helper's BOM tables from the brand's database; on failure says why and returns false.</summary>
        private bool LoadBOMData()
        {
            try
            {
                AHC.ReloadAllDataSets();
                return true;
            }
            catch (Exception ex)
            {
                MessageBox.Show(this, ex.Message, Resources.Strings.ApplicationName, MessageBoxButtons.OK, MessageBoxIcon.Error);
                return false;
            }
        }

        /// <summary>The BOM range tables' editor, over the helper and the editor's app object.</summary>
        private Form RangeLookups()
        {
            FormEditRangeLookups form = new FormEditRangeLookups();
            form.Initialize(AHC, m_oAppObject);
            return form;
        }

        private void ShowView(Form view)
        {
            view.MdiParent = this;
            view.Show();
        }
    }
}
