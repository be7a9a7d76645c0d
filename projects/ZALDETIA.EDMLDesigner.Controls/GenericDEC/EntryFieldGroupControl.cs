/*
 * Shows a titled box of entry fields followed by nested groups, rebuilding its inner stack
 * whenever either list changes. A field added to EntryFields gets this group as its parent and a
 * subscription to its ValueValidated. That event is raised again as EntryFieldValidated, with this
 * group as sender and the field in the args, so a listener on the group hears every field's
 * validation.
 */
using System;
using System.ComponentModel;
using System.Windows.Forms;

namespace ZALDETIA.EDMLDesigner.Controls.GenericDEC
{
    /// <summary>
    /// A titled group of entry fields and nested groups, stacked top to bottom. A field added to
    /// the group takes it as its parent group, and its validated value is reported by the group.
    /// </summary>
    public class EntryFieldGroupControl : UserControl
    {
        public delegate void EntryFieldValidatedHandler(object sender, EntryFieldValueChangedEventArgs e);
        public event EntryFieldValidatedHandler EntryFieldValidated;

        /// <summary>
        /// AutoSize on the box and the panel lets the control grow to fit whatever is stacked
        /// inside.
        /// </summary>
        private readonly GroupBox grpFields = new GroupBox { Dock = DockStyle.Fill, AutoSize = true };
        private readonly FlowLayoutPanel pnlFields = new FlowLayoutPanel { Dock = DockStyle.Fill, AutoSize = true, FlowDirection = FlowDirection.TopDown, WrapContents = false };

        public EntryFieldGroupControl()
        {
            AutoSize = true;
            grpFields.Controls.Add(pnlFields);
            Controls.Add(grpFields);
            // Both lists feed one handler, and each lambda passes its own list as sender so the
            // handler can tell which one changed.
            EntryFields.ListChanged += (s, e) => Items_ListChanged(EntryFields, e);
            EntryFieldGroups.ListChanged += (s, e) => Items_ListChanged(EntryFieldGroups, e);
        }

        /// <summary>The group's title.</summary>
        public string ID
        {
            get { return grpFields.Text; }
            set { grpFields.Text = value; }
        }

        [DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
        public BindingList<EntryFieldControl> EntryFields { get; } = new BindingList<EntryFieldControl>();

        [DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
        public BindingList<EntryFieldGroupControl> EntryFieldGroups { get; } = new BindingList<EntryFieldGroupControl>();

        /// <summary>The fields, then the nested groups, are shown again in list order.</summary>
        private void Items_ListChanged(object sender, ListChangedEventArgs e)
        {
            // Only additions to EntryFields wire a field; nested groups are just displayed.
            if (e.ListChangedType == ListChangedType.ItemAdded && sender == EntryFields)
            {
                EntryFieldControl oField = EntryFields[e.NewIndex];
                oField.ParentEntryFieldGroup = this;
                // Unsubscribing before subscribing means a field added more than once still
                // reports each validation only once.
                oField.ValueValidated -= Field_ValueValidated;
                oField.ValueValidated += Field_ValueValidated;
            }
            // Every change clears and re-adds all controls, so the panel always shows all fields
            // first and then all groups, in list order; suspending layout avoids a relayout for
            // each control added.
            pnlFields.SuspendLayout();
            pnlFields.Controls.Clear();
            foreach (EntryFieldControl oField in EntryFields)
                pnlFields.Controls.Add(oField);
            foreach (EntryFieldGroupControl oGroup in EntryFieldGroups)
                pnlFields.Controls.Add(oGroup);
            pnlFields.ResumeLayout(true);
        }

        private void Field_ValueValidated(object sender, EventArgs e)
        {
            // The sender becomes this group, and the field that validated travels in the args.
            EntryFieldValidated?.Invoke(this, new EntryFieldValueChangedEventArgs((EntryFieldControl)sender));
        }
    }
}
