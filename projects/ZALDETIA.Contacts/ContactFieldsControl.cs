/*
 * Builds a two-column grid of label and text-box rows. Each row is keyed by a name and bound by
 * reflection to a ClientsStruct field or property. Subclasses call AddField in display order.
 * LoadFields and SaveFields then copy every row to and from a contact, and FieldEdited reports
 * user typing but not loads.
 */
namespace ZALDETIA.Contacts
{
    using System;
    using System.Collections.Generic;
    using System.Reflection;
    using System.Windows.Forms;
    using TormeVex;

    /// <summary>
    /// The rows of labelled text boxes the contact tabs show, each bound to a ClientsStruct field
    /// or property by name.
    /// </summary>
    public class ContactFieldsControl : UserControl
    {
        /// <summary>
        /// The first column sizes to the widest label, and the boxes fill the rest of the width.
        /// </summary>
        protected readonly TableLayoutPanel m_oLayout = new TableLayoutPanel { Dock = DockStyle.Fill, ColumnCount = 2, AutoScroll = true };
        /// <summary>
        /// These three dictionaries share one key per row. Boxes and labels are reached by key, and
        /// m_oMembers maps the key to the ClientsStruct member name.
        /// </summary>
        protected readonly Dictionary<string, TextBox> m_oBoxes = new Dictionary<string, TextBox>();
        protected readonly Dictionary<string, Label> m_oLabels = new Dictionary<string, Label>();
        private readonly Dictionary<string, string> m_oMembers = new Dictionary<string, string>();
        /// <summary>
        /// While true, TextChanged on the boxes does not call FieldEdited, so programmatic fills
        /// are not reported as edits.
        /// </summary>
        protected bool m_bLoading;

        public ContactFieldsControl()
        {
            m_oLayout.ColumnStyles.Add(new ColumnStyle(SizeType.AutoSize));
            m_oLayout.ColumnStyles.Add(new ColumnStyle(SizeType.Percent, 100));
            Controls.Add(m_oLayout);
        }

        protected TextBox AddField(string key, string label, string member)
        {
            Label oLabel = new Label { Text = label, AutoSize = true, Anchor = AnchorStyles.Left };
            TextBox oBox = new TextBox { Name = "txt" + key, Dock = DockStyle.Fill };
            oBox.TextChanged += (s, e) => { if (!m_bLoading) FieldEdited(key, oBox.Text); };
            // The label is added before the box, so each row lands at child indexes 2i and 2i+1.
            // AddressControl.ReOrderControls relies on that pairing.
            m_oLayout.Controls.Add(oLabel);
            m_oLayout.Controls.Add(oBox);
            // A repeated key overwrites its dictionary entries, but both earlier controls stay in
            // the layout.
            m_oBoxes[key] = oBox;
            m_oLabels[key] = oLabel;
            m_oMembers[key] = member;
            return oBox;
        }

        protected void AddRow(Control control)
        {
            m_oLayout.Controls.Add(control);
            // The control spans both columns, so it takes a whole row and keeps the label/box
            // pairing of later rows intact.
            m_oLayout.SetColumnSpan(control, 2);
        }

        /// <summary>Called after the user edits a field (not while loading).</summary>
        protected virtual void FieldEdited(string key, string value) { }

        /// <summary>Fills the boxes from the struct; a missing value shows as empty.</summary>
        protected void LoadFields(ClientsStruct contact)
        {
            m_bLoading = true;
            foreach (KeyValuePair<string, TextBox> field in m_oBoxes)
            {
                // Convert.ToString turns a null member into an empty string, so a missing value
                // shows as an empty box.
                field.Value.Text = Convert.ToString(GetMember(contact, m_oMembers[field.Key]));
            }
            m_bLoading = false;
        }

        protected void SaveFields(ClientsStruct contact)
        {
            foreach (KeyValuePair<string, TextBox> field in m_oBoxes)
            {
                // Every box is written back as a string, even if it is empty.
                SetMember(contact, m_oMembers[field.Key], field.Value.Text);
            }
        }

        protected bool FieldsHaveData()
        {
            foreach (TextBox oBox in m_oBoxes.Values)
            {
                if (oBox.Text.Trim().Length > 0)
                    return true;
            }
            return false;
        }

        protected static object GetMember(ClientsStruct contact, string member)
        {
            FieldInfo field = typeof(ClientsStruct).GetField(member);
            // A public field is tried first, then a property. A name that matches neither leaves
            // GetProperty returning null, so the call throws NullReferenceException.
            return field != null ? field.GetValue(contact) : typeof(ClientsStruct).GetProperty(member).GetValue(contact, null);
        }

        protected static void SetMember(ClientsStruct contact, string member, string value)
        {
            FieldInfo field = typeof(ClientsStruct).GetField(member);
            // The value is always a string, so the bound member must accept a string or SetValue
            // throws ArgumentException.
            if (field != null)
                field.SetValue(contact, value);
            else
                typeof(ClientsStruct).GetProperty(member).SetValue(contact, value, null);
        }

        /// <summary>Shows, hides or locks a field's label and box.</summary>
        protected void ApplyState(string key, ControlStateEnum state)
        {
            // NotVisible hides both the label and the box. Only VisibleAndEnabled enables the box,
            // so any other visible state shows it disabled.
            m_oLabels[key].Visible = m_oBoxes[key].Visible = state != ControlStateEnum.NotVisible;
            m_oBoxes[key].Enabled = state == ControlStateEnum.VisibleAndEnabled;
        }
    }
}
