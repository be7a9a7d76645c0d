using System.Windows.Forms;
using TormeVex;

namespace WeltaRiaEditor
{
    /// <summary>
    /// The business segment picker that the editor's PricingCodes opens from a row's segment cell: it
    /// lists the segments, starts on the one named, and on OK hands back the chosen one (none
    /// when the blank entry is chosen).
    /// </summary>
    public class BusinessSegmentSelector : Form
    {
        private readonly ListBox lstSegments = new ListBox();

        public BusinessSegmentSelector(string currentName, BusinessSegmentList segments)
        {
            Text = "Business Segment";
            lstSegments.DisplayMember = "Name";
            lstSegments.Items.Add(new BusinessSegment { Name = string.Empty });
            if (segments != null)
            {
                foreach (BusinessSegment segment in segments)
                {
                    lstSegments.Items.Add(segment);
                    if (segment.Name == currentName)
                        lstSegments.SelectedItem = segment;
                }
            }
            SelectorLayout.Lay(this, lstSegments);
        }

        public BusinessSegment Result
        {
            get { return lstSegments.SelectedIndex > 0 ? (BusinessSegment)lstSegments.SelectedItem : null; }
        }
    }

    /// <summary>
    /// The product group picker that the editor's PricingCodes opens from a row's group cell: on OK it
    /// hands back the chosen group's name and ID (an empty name and 0 for the blank entry).
    /// </summary>
    public class ProductGroupSelector : Form
    {
        private readonly ListBox lstGroups = new ListBox();

        public ProductGroupSelector(string currentName, System.Collections.Generic.Dictionary<int, string> groups)
        {
            Text = "Product Group";
            lstGroups.DisplayMember = "Value";
            lstGroups.Items.Add(new System.Collections.Generic.KeyValuePair<int, string>(0, string.Empty));
            if (groups != null)
            {
                foreach (var group in groups)
                {
                    lstGroups.Items.Add(group);
                    if (group.Value == currentName)
                        lstGroups.SelectedItem = group;
                }
            }
            SelectorLayout.Lay(this, lstGroups);
        }

        private System.Collections.Generic.KeyValuePair<int, string> Selected
        {
            get { return lstGroups.SelectedIndex > 0 ? (System.Collections.Generic.KeyValuePair<int, string>)lstGroups.SelectedItem : new System.Collections.Generic.KeyValuePair<int, string>(0, string.Empty); }
        }

        public string Result { get { return Selected.Value; } }

        public int ResultID { get { return Selected.Key; } }
    }

    internal static class SelectorLayout
    {
        /// <summary>A list above OK and Cancel; a double click on the list is an OK.</summary>
        internal static void Lay(Form form, ListBox list)
        {
            form.FormBorderStyle = FormBorderStyle.FixedDialog;
            form.MinimizeBox = form.MaximizeBox = false;
            form.ClientSize = new System.Drawing.Size(260, 260);
            list.SetBounds(10, 10, 240, 205);
            if (list.SelectedIndex < 0)
                list.SelectedIndex = 0;
            var butOK = new Button { Text = "OK", DialogResult = DialogResult.OK };
            butOK.SetBounds(94, 225, 75, 23);
            var butCancel = new Button { Text = "Cancel", DialogResult = DialogResult.Cancel };
            butCancel.SetBounds(175, 225, 75, 23);
            list.DoubleClick += (s, e) => form.DialogResult = DialogResult.OK;
            form.Controls.AddRange(new Control[] { list, butOK, butCancel });
            form.AcceptButton = butOK;
            form.CancelButton = butCancel;
        }
    }
}
