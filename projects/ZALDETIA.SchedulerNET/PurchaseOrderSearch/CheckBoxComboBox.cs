using System;
using System.Collections;
using System.Collections.Generic;
using System.ComponentModel;
using System.Drawing;
using System.Linq;
using System.Windows.Forms;

namespace ZALDETIA.Controls.PropControl
{
    /// <summary>
    /// Written from its callers (FormPurchaseOrderSearch and its designer). A combo box whose
    /// drop-down is a list of check boxes, one per item of its DataSource, labelled by DisplayMemberSingleItem.
    /// Checking one writes the item's ValueMember property (a bool); the box shows the checked items' names.
    /// </summary>
    public class CheckBoxComboBox : ComboBox
    {
        private readonly List<CheckBoxComboBoxItem> m_oItems = new List<CheckBoxComboBoxItem>();
        private readonly FlowLayoutPanel m_pnlList = new FlowLayoutPanel { FlowDirection = FlowDirection.TopDown, WrapContents = false, AutoScroll = true };
        private readonly ToolStripDropDown m_oDropDown = new ToolStripDropDown { Padding = Padding.Empty };
        private string m_sDisplayMemberSingleItem = string.Empty;

        public CheckBoxComboBox()
        {
            DropDownHeight = 1;
            CheckBoxProperties = new CheckBoxProperties();
            m_oDropDown.Items.Add(new ToolStripControlHost(m_pnlList) { Padding = Padding.Empty, AutoSize = false });
        }

        [Browsable(false)]
        public List<CheckBoxComboBoxItem> CheckBoxItems
        {
            get { return m_oItems; }
        }

        public CheckBoxProperties CheckBoxProperties { get; set; }

        /// <summary>The item property each check box shows.</summary>
        public string DisplayMemberSingleItem
        {
            get { return m_sDisplayMemberSingleItem; }
            set
            {
                m_sDisplayMemberSingleItem = value ?? string.Empty;
                foreach (CheckBoxComboBoxItem item in m_oItems)
                    item.Text = Read(item.ComboBoxItem, m_sDisplayMemberSingleItem);
            }
        }

        /// <summary>Unchecks every item.</summary>
        public void ClearSelection()
        {
            foreach (CheckBoxComboBoxItem item in m_oItems)
                item.Checked = false;
        }

        protected override void OnDataSourceChanged(EventArgs e)
        {
            base.OnDataSourceChanged(e);
            m_oItems.Clear();
            m_pnlList.Controls.Clear();
            IEnumerable source = DataSource as IEnumerable;
            if (source != null)
                foreach (object each in source)
                {
                    CheckBoxComboBoxItem item = new CheckBoxComboBoxItem(this, each) { Text = Read(each, m_sDisplayMemberSingleItem), AutoSize = true };
                    CheckBoxProperties.ApplyTo(item);
                    m_oItems.Add(item);
                    m_pnlList.Controls.Add(item);
                }
            ShowChecked();
        }

        protected override void OnKeyPress(KeyPressEventArgs e)
        {
            e.Handled = true;
        }

        /// <summary>Shows the check boxes below the box in place of its own list.</summary>
        protected override void OnDropDown(EventArgs e)
        {
            base.OnDropDown(e);
            BeginInvoke((Action)(() =>
            {
                DroppedDown = false;
                int height = Math.Min(200, m_oItems.Sum(i => i.Height + i.Margin.Vertical) + 4);
                m_pnlList.Size = m_oDropDown.Items[0].Size = new Size(Math.Max(Width, 120), Math.Max(height, 20));
                m_oDropDown.Show(this, new Point(0, Height));
            }));
        }

        /// <summary>An item's checked state changed: kept on the item (ValueMember) and shown in the box.</summary>
        internal void ItemChecked(CheckBoxComboBoxItem Item)
        {
            if (!string.IsNullOrEmpty(ValueMember) && Item.ComboBoxItem != null)
            {
                PropertyDescriptor property = TypeDescriptor.GetProperties(Item.ComboBoxItem)[ValueMember];
                if (property != null && !property.IsReadOnly && property.PropertyType == typeof(bool))
                    property.SetValue(Item.ComboBoxItem, Item.Checked);
            }
            ShowChecked();
        }

        private void ShowChecked()
        {
            Text = string.Join(", ", m_oItems.Where(i => i.Checked).Select(i => i.Text));
        }

        private static string Read(object Item, string Member)
        {
            if (Item == null)
                return string.Empty;
            PropertyDescriptor property = string.IsNullOrEmpty(Member) ? null : TypeDescriptor.GetProperties(Item)[Member];
            object value = property == null ? Item : property.GetValue(Item);
            return value == null ? string.Empty : value.ToString();
        }
    }

    /// <summary>Written from its callers. One check box of a CheckBoxComboBox, with the item it stands for.</summary>
    public class CheckBoxComboBoxItem : CheckBox
    {
        private readonly CheckBoxComboBox m_oOwner;

        public CheckBoxComboBoxItem(CheckBoxComboBox Owner, object ComboBoxItem)
        {
            m_oOwner = Owner;
            this.ComboBoxItem = ComboBoxItem;
        }

        /// <summary>The item of the combo box's DataSource.</summary>
        public object ComboBoxItem { get; }

        protected override void OnCheckedChanged(EventArgs e)
        {
            base.OnCheckedChanged(e);
            m_oOwner.ItemChecked(this);
        }
    }

    /// <summary>Written from its callers (the designer). How the check boxes of a CheckBoxComboBox look.</summary>
    [TypeConverter(typeof(ExpandableObjectConverter))]
    public class CheckBoxProperties
    {
        public Color ForeColor { get; set; } = SystemColors.ControlText;

        internal void ApplyTo(CheckBox Box)
        {
            Box.ForeColor = ForeColor;
        }
    }
}
