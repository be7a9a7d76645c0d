using System;
using System.Collections.Generic;
using System.Drawing;
using System.Windows.Forms;

namespace ZALDETIA.Controls.PropControl
{
    /// <summary>
    /// A list of named values under category headings: a list value is picked from a drop-down,
    /// another is typed (Enter or leaving the box commits it; Enter goes on to the next row when GoToNextControlOnEnter). Each change raises PropertyChanged.
    /// Rows are added with AddCategory/AddCategoryAttribute and shown as they are added; UpdateMe redraws them.
    /// </summary>
    public class PropControl : UserControl
    {
        private const int RowHeight = 24;

        public delegate void OnPropertyChangeHandler(object sender, PropChangeEventArgs e);
        public event OnPropertyChangeHandler PropertyChanged;

        private readonly List<KeyValuePair<Guid, string>> categories = new List<KeyValuePair<Guid, string>>();
        private readonly Dictionary<Guid, List<PropAttributeItem>> attributes = new Dictionary<Guid, List<PropAttributeItem>>();
        private Guid savedSelectedID;
        private int nextY;

        public PropControl()
        {
            AutoScroll = true;
        }

        public bool GoToNextControlOnEnter { get; set; }
        public bool AutoAdvanceToAnyProperty { get; set; }
        public bool EnableAutoAdvance { get; set; }
        public bool HelpDisabled { get; set; }
        public bool HideSelection { get; set; }

        /// <summary>The ID of the row being edited.</summary>
        public Guid SelectedID { get; set; }

        public delegate void OnPropControlButtonClick(object sender, PropChangeEventArgs e);
        /// <summary>Raised by the button of a ButtonEdit row.</summary>
        public event OnPropControlButtonClick ButtonClick;
        /// <summary>Raised when a row's editor is entered.</summary>
        public event OnPropertyChangeHandler PropertySelected;

        /// <summary>The categories added since the last ClearMe, each with its rows, in order.</summary>
        public List<PropCategoryItem> Categories
        {
            get
            {
                List<PropCategoryItem> list = new List<PropCategoryItem>();
                foreach (KeyValuePair<Guid, string> category in categories)
                    list.Add(new PropCategoryItem(category.Key, category.Value, attributes[category.Key]));
                return list;
            }
        }

        public Guid AddCategory(string name)
        {
            Guid id = Guid.NewGuid();
            categories.Add(new KeyValuePair<Guid, string>(id, name));
            attributes[id] = new List<PropAttributeItem>();
            AddHeading(name);
            return id;
        }

        /// <summary>A row of the last category added is shown at once; a row of an earlier one redraws the list.</summary>
        public void AddCategoryAttribute(Guid categoryID, ref PropAttributeItem item)
        {
            attributes[categoryID].Add(item);
            if (categories[categories.Count - 1].Key == categoryID)
                AddRow(item);
            else
                UpdateMe();
        }

        public void ClearMe()
        {
            categories.Clear();
            attributes.Clear();
            Controls.Clear();
            nextY = 0;
        }

        /// <summary>Redraws the rows, so that editors show values changed since they were added.</summary>
        public override void Refresh()
        {
            UpdateMe();
            base.Refresh();
        }

        public void SaveState()
        {
            savedSelectedID = SelectedID;
        }

        public void RestoreState()
        {
            SelectedID = savedSelectedID;
            foreach (Control editor in Controls)
            {
                PropAttributeItem item = editor.Tag as PropAttributeItem;
                if (item != null && item.ID == SelectedID && SelectedID != Guid.Empty)
                    editor.Select();
            }
        }

        /// <summary>Redraws the rows added since the last ClearMe.</summary>
        public void UpdateMe()
        {
            SuspendLayout();
            Controls.Clear();
            nextY = 0;
            foreach (KeyValuePair<Guid, string> category in categories)
            {
                AddHeading(category.Value);
                foreach (PropAttributeItem item in attributes[category.Key])
                    AddRow(item);
            }
            ResumeLayout();
        }

        private int LabelWidth
        {
            get { return Math.Max(120, Width / 2); }
        }

        private void AddHeading(string name)
        {
            Controls.Add(new Label { Text = name, Font = new Font(Font, FontStyle.Bold), Location = new Point(0, nextY), Size = new Size(Width, RowHeight), Anchor = AnchorStyles.Left | AnchorStyles.Right | AnchorStyles.Top });
            nextY += RowHeight;
        }

        /// <summary>A row's label and editor; entering the editor selects the row and raises PropertySelected, and a ButtonEdit row gets its button.</summary>
        private void AddRow(PropAttributeItem item)
        {
            int labelWidth = LabelWidth;
            Controls.Add(new Label { Text = item.Name, Location = new Point(8, nextY + 3), Size = new Size(labelWidth - 8, RowHeight - 3) });
            Control editor = item.Type == PropAttributeType.List || item.Type == PropAttributeType.DropDownList ? (Control)ListEditor(item) : TextEditor(item);
            editor.Tag = item;
            editor.Enabled = !item.Locked;
            editor.BackColor = item.BackGroundColor;
            editor.Location = new Point(labelWidth, nextY);
            editor.Size = new Size(Math.Max(60, Width - labelWidth - 4), RowHeight);
            editor.Anchor = AnchorStyles.Left | AnchorStyles.Right | AnchorStyles.Top;
            editor.Enter += delegate
            {
                SelectedID = item.ID;
                if (PropertySelected != null)
                    PropertySelected(this, new PropChangeEventArgs(item, item.Value));
            };
            if (item.Type == PropAttributeType.ButtonEdit)
            {
                Button button = new Button { Text = "...", Dock = DockStyle.Right, Width = RowHeight };
                button.Click += delegate { if (ButtonClick != null) ButtonClick(this, new PropChangeEventArgs(item, item.Value)); };
                editor.Controls.Add(button);
            }
            Controls.Add(editor);
            nextY += RowHeight;
        }

        private ComboBox ListEditor(PropAttributeItem item)
        {
            ComboBox combo = new ComboBox { DropDownStyle = ComboBoxStyle.DropDown };
            combo.Items.AddRange(item.Values.ToArray());
            combo.Text = item.Value;
            combo.SelectedIndexChanged += delegate
            {
                if (combo.SelectedIndex >= 0 && (string)combo.SelectedItem != item.Value)
                    Commit(item, (string)combo.SelectedItem);
            };
            return combo;
        }

        private TextBox TextEditor(PropAttributeItem item)
        {
            TextBox text = new TextBox { Text = item.Value };
            text.KeyDown += (sender, e) =>
            {
                if (e.KeyCode != Keys.Enter)
                    return;
                int row = Editors().IndexOf(text);
                if (text.Text != item.Value)
                    Commit(item, text.Text);
                // The rows may be redrawn by the change: the next row is taken from those that stand now.
                List<Control> editors = Editors();
                if (GoToNextControlOnEnter && row + 1 < editors.Count)
                    editors[row + 1].Select();
            };
            text.Leave += delegate { if (text.Text != item.Value) Commit(item, text.Text); };
            return text;
        }

        private List<Control> Editors()
        {
            List<Control> editors = new List<Control>();
            foreach (Control control in Controls)
                if (control.Tag is PropAttributeItem)
                    editors.Add(control);
            return editors;
        }

        private void Commit(PropAttributeItem item, string value)
        {
            item.Value = value;
            SelectedID = item.ID;
            if (PropertyChanged != null)
                PropertyChanged(this, new PropChangeEventArgs(item, value));
        }
    }
}
