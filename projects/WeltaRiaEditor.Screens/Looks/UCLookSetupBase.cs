using System;
using System.Collections.Generic;
using System.Linq;
using System.Windows.Forms;

namespace WeltaRiaEditor
{
    /// <summary>
    /// The pages of the editor's Looks Setup (frmLooksSetup): ratio answers, base looks and looks. Written
    /// from the form's calls. Each page lists its rows of one ratio configuration from the data
    /// access, shows the selected row's fields to edit and, where it has them, the rows it links to as a
    /// checked list, and saves it (Save, or ForceSave when the form asks). An edit or a new row marks the
    /// page as needing to save (IsNeedToSave) until it is saved or reloaded; meanwhile the list is held.
    /// </summary>
    public abstract class UCLookSetupBase : UserControl
    {
        protected readonly EditorAppObject m_AO;
        private readonly string m_sItemName;
        private readonly ComboBox cboConfiguration = new ComboBox { Name = "cboConfiguration", DropDownStyle = ComboBoxStyle.DropDownList };
        private readonly ListBox lstItems = new ListBox { Name = "lstItems" };
        private readonly PropertyGrid pgItem = new PropertyGrid { Name = "pgItem", ToolbarVisible = false, HelpVisible = false };
        private readonly CheckedListBox clbLinks = new CheckedListBox { Name = "clbLinks", DisplayMember = "Name", CheckOnClick = true };
        private bool m_bNeedToSave;
        private bool m_bLoading;

        protected UCLookSetupBase(EditorAppObject AO, string itemName, string displayMember, bool hasLinks)
        {
            m_AO = AO;
            m_sItemName = itemName;
            Dock = DockStyle.Fill;
            cboConfiguration.SetBounds(10, 10, 200, 21);
            cboConfiguration.Items.AddRange(Enum.GetValues(typeof(RatioConfiguration)).Cast<object>().ToArray());
            cboConfiguration.SelectedIndex = 0;
            cboConfiguration.SelectedIndexChanged += (s, e) => ReLoad();
            lstItems.SetBounds(10, 40, 200, 300);
            lstItems.DisplayMember = displayMember;
            lstItems.SelectedIndexChanged += (s, e) => ShowItem();
            pgItem.SetBounds(220, 10, hasLinks ? 260 : 410, 330);
            pgItem.PropertyValueChanged += (s, e) => IsNeedToSave = true;
            clbLinks.SetBounds(490, 10, 140, 330);
            clbLinks.Visible = hasLinks;
            clbLinks.ItemCheck += (s, e) => { if (!m_bLoading) IsNeedToSave = true; };
            Controls.AddRange(new Control[] { cboConfiguration, lstItems, pgItem, clbLinks });
            AddButton("butAdd", "Add", 10, (s, e) => { lstItems.SelectedIndex = lstItems.Items.Add(NewItem(Configuration)); IsNeedToSave = true; });
            AddButton("butSave", "Save", 95, (s, e) => ForceSave());
        }

        private void AddButton(string name, string text, int left, EventHandler click)
        {
            var button = new Button { Name = name, Text = text };
            button.SetBounds(left, 350, 75, 23);
            button.Click += click;
            Controls.Add(button);
        }

        protected RatioConfiguration Configuration => (RatioConfiguration)cboConfiguration.SelectedItem;

        public bool IsNeedToSave
        {
            get { return m_bNeedToSave; }
            private set { m_bNeedToSave = value; lstItems.Enabled = cboConfiguration.Enabled = !value; }
        }

        public string ErrorMessage => "Save the " + m_sItemName + " changes before changing pages.";

        /// <summary>Lists the rows again and selects the one CheckedID names, else the first; drops unsaved edits.</summary>
        public void ReLoad()
        {
            ReLoad(CheckedID);
        }

        private void ReLoad(int selectID)
        {
            m_bLoading = true;
            lstItems.Items.Clear();
            lstItems.Items.AddRange(GetItems(Configuration).ToArray());
            clbLinks.Items.Clear();
            clbLinks.Items.AddRange(GetLinkChoices(Configuration).ToArray());
            int index = lstItems.Items.Cast<object>().ToList().FindIndex(item => IdOf(item) == selectID);
            lstItems.SelectedIndex = index >= 0 ? index : lstItems.Items.Count > 0 ? 0 : -1;
            ShowItem();
            IsNeedToSave = false;
            m_bLoading = false;
        }

        private void ShowItem()
        {
            bool loading = m_bLoading;
            m_bLoading = true;
            pgItem.SelectedObject = lstItems.SelectedItem;
            for (int i = 0; i < clbLinks.Items.Count; i++)
                clbLinks.SetItemChecked(i, lstItems.SelectedItem != null && IsLinked(lstItems.SelectedItem, clbLinks.Items[i]));
            m_bLoading = loading;
        }

        /// <summary>Saves the selected row with its checked links and lists the rows again with it selected. False when the save failed.</summary>
        public bool ForceSave()
        {
            object item = lstItems.SelectedItem;
            if (item == null)
                return true;
            bool isNew = IdOf(item) == 0;
            try
            {
                Save(item, clbLinks.CheckedItems.Cast<object>().ToList());
            }
            catch (Exception ex)
            {
                MessageBox.Show(ex.Message, "Information", MessageBoxButtons.OK, MessageBoxIcon.Exclamation);
                return false;
            }
            ReLoad(IdOf(item));
            if (isNew)
                CountChanged();
            return true;
        }

        protected abstract IEnumerable<object> GetItems(RatioConfiguration configuration);
        protected abstract object NewItem(RatioConfiguration configuration);
        protected abstract int IdOf(object item);
        protected abstract void Save(object item, List<object> links);
        protected abstract void CountChanged();
        protected virtual int CheckedID => -1;
        protected virtual IEnumerable<object> GetLinkChoices(RatioConfiguration configuration) => Enumerable.Empty<object>();
        protected virtual bool IsLinked(object item, object choice) => false;
    }
}
