using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Windows.Forms;

namespace ZALDETIA.Controls
{
    /// <summary>
    /// A combo box that completes what is typed from its items; with LimitToList only an item of
    /// the list is kept when it loses focus.
    /// </summary>
    public class AutoCompleteComboBox : ComboBox
    {
        public enum StyleComboBox
        {
            NONE,
            Normal,
            Standard,
            DropDownList,
            ComboBoxLabel
        }

        private StyleComboBox m_Style = StyleComboBox.Normal;

        public AutoCompleteComboBox()
        {
            AutoCompleteMode = AutoCompleteMode.SuggestAppend;
            AutoCompleteSource = AutoCompleteSource.ListItems;
        }

        public bool LimitToList { get; set; }

        public StyleComboBox Style
        {
            get { return m_Style; }
            set
            {
                m_Style = value;
                DropDownStyle = value == StyleComboBox.DropDownList ? ComboBoxStyle.DropDownList : ComboBoxStyle.DropDown;
            }
        }

        protected override void OnValidating(CancelEventArgs e)
        {
            if (LimitToList && DropDownStyle != ComboBoxStyle.DropDownList && Text.Length > 0)
            {
                int index = FindStringExact(Text);
                if (index < 0)
                    Text = string.Empty;
                else
                    SelectedIndex = index;
            }
            base.OnValidating(e);
        }
    }

    /// <summary>A panel showing one line of text.</summary>
    public class TextControl : UserControl
    {
        private readonly Label m_Label = new Label();

        public TextControl()
        {
            m_Label.Dock = DockStyle.Fill;
            m_Label.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            Controls.Add(m_Label);
        }

        public string DisplayText
        {
            get { return m_Label.Text; }
            set { m_Label.Text = value; }
        }
    }
}

namespace ZALDETIA.Controls.PropControl
{
    /// <summary>
    /// A combo box whose items are checked in its drop-down list: choosing an item checks or
    /// unchecks it, and the box shows the names of the checked items.
    /// </summary>
    public class CheckBoxComboBox : ComboBox
    {
        private List<CheckBoxComboBoxItem> m_Items = new List<CheckBoxComboBoxItem>();
        private bool m_Toggling;

        public CheckBoxComboBox()
        {
            DropDownStyle = ComboBoxStyle.DropDownList;
            CheckBoxProperties = new CheckBoxProperties();
        }

        public CheckBoxProperties CheckBoxProperties { get; set; }

        /// <summary>The member shown for an item in the list; DisplayMember is what the closed box shows.</summary>
        public string DisplayMemberSingleItem { get; set; }

        public List<CheckBoxComboBoxItem> CheckBoxItems
        {
            get { return m_Items; }
        }

        protected override void OnDataSourceChanged(System.EventArgs e)
        {
            base.OnDataSourceChanged(e);
            m_Items = new List<CheckBoxComboBoxItem>();
            System.Collections.IEnumerable items = DataSource as System.Collections.IEnumerable;
            if (items != null)
            {
                foreach (object item in items)
                    m_Items.Add(new CheckBoxComboBoxItem(item));
            }
        }

        public void ClearSelection()
        {
            foreach (CheckBoxComboBoxItem item in m_Items)
                item.Checked = false;
        }

        protected override void OnSelectionChangeCommitted(System.EventArgs e)
        {
            if (!m_Toggling && SelectedIndex >= 0 && SelectedIndex < m_Items.Count)
            {
                m_Toggling = true;
                m_Items[SelectedIndex].Checked = !m_Items[SelectedIndex].Checked;
                RefreshItems();
                m_Toggling = false;
            }
            base.OnSelectionChangeCommitted(e);
        }
    }
}

namespace ZALDETIA.ItemMasterControl
{
}

namespace ZALDETIA.TransactionControl
{
    /// <summary>Which journal entries the transaction screen shows.</summary>
    public class JournalPreferences
    {
        /// <summary>The document types shown (InventoryTransactionDocType values); none means all.</summary>
        public List<int> DocTypes { get; set; } = new List<int>();
        /// <summary>0 all, 1 the last 30 days, 2 the last 90 days, 3 between FromDate and ToDate.</summary>
        public int Range { get; set; }
        public DateTime? FromDate { get; set; }
        public DateTime? ToDate { get; set; }
        public string DocumentNumber { get; set; } = string.Empty;
        public string Reason { get; set; } = string.Empty;
        public string SubLocation { get; set; } = string.Empty;
        public string UserName { get; set; } = string.Empty;
        public string LotNumber { get; set; } = string.Empty;
        public ZALDETIA.TransactionControl.JournalLocationFilter LocationFilter { get; set; }
    }
}

namespace ZALDETIA.SchedulerNET
{
    /// <summary>Why a work order goes on back order.</summary>
    public class BackOrderReason
    {
    }

    /// <summary>A binding list that sorts by the column its grid asks for.</summary>
    public class SortableBindingList<T> : BindingList<T>
    {
    }

    /// <summary>A grid column choosing a value of the enum.</summary>
    public class DataGidViewEnumComboBoxColumn<T> : DataGridViewComboBoxColumn
    {
    }
}
