/*
 * A dialog that lists drawing offset group types supplied by the caller and, after OK or Cancel
 * closes it, reports the item selected in the list.
 */
using System;
using System.Collections.Generic;
using System.Windows.Forms;

namespace WeltaRiaEditor.DrawingDiscovery.UI
{
    /// <summary>Asks for the type of a new drawing offset group among the types its caller lists.</summary>
    public class SelectDrawingGroupTypeForm : Form
    {
        private readonly ListBox lstTypes = new ListBox { Dock = DockStyle.Fill, DisplayMember = "Name" };

        public SelectDrawingGroupTypeForm()
        {
            Text = "Select Drawing Group Type";
            Button btnOK = new Button { Text = "OK", DialogResult = DialogResult.OK, Dock = DockStyle.Bottom };
            Button btnCancel = new Button { Text = "Cancel", DialogResult = DialogResult.Cancel, Dock = DockStyle.Bottom };
            Controls.Add(lstTypes);
            Controls.Add(btnOK);
            Controls.Add(btnCancel);
            AcceptButton = btnOK;
            CancelButton = btnCancel;
            // The list is bound only on Load, so the caller must fill AvailableOffsetGroupTypes
            // before showing the form.
            Load += (sender, e) => lstTypes.DataSource = AvailableOffsetGroupTypes;
        }

        public List<DrawingOffsetGroupType> AvailableOffsetGroupTypes { get; } = new List<DrawingOffsetGroupType>();

        public DrawingOffsetGroupType SelectedOffsetGroupType
        {
            // Null when nothing is selected.
            get { return lstTypes.SelectedItem as DrawingOffsetGroupType; }
        }
    }
}
