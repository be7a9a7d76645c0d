using System.Collections.Generic;
using System.Drawing;
using System.Windows.Forms;

namespace WeltaRiaEditor
{
    /// <summary>
    /// The chooser that the editor's NFRC extra code rule opens for its manufacturer codes or its product
    /// lines: the values the database holds, with the rule's current ones checked; on OK,
    /// SelectedItems holds the checked values. Product lines are offered for the chosen
    /// manufacturers only, by the prefix rule the rule's screen filters them with.
    /// </summary>
    public class FormNFRCChooseValues : Form
    {
        private readonly CheckedListBox clbValues = new CheckedListBox();

        public FormNFRCChooseValues(Icon icon, List<string> manufacturerCodes, List<string> productLines, bool manufacturerIdentifier, List<string> sortedValues)
        {
            Icon = icon;
            Text = manufacturerIdentifier ? "Choose Manufacturer Codes" : "Choose Product Lines";
            ClientSize = new Size(300, 400);
            List<string> current = manufacturerIdentifier ? manufacturerCodes : productLines;
            foreach (string value in sortedValues)
            {
                if (!manufacturerIdentifier && manufacturerCodes != null && !manufacturerCodes.Contains(value.Split('-')[0].ToUpper()))
                    continue;
                clbValues.Items.Add(value, current != null && current.Contains(value));
            }
            clbValues.CheckOnClick = true;
            clbValues.SetBounds(10, 10, 280, 345);
            clbValues.Anchor = AnchorStyles.Top | AnchorStyles.Bottom | AnchorStyles.Left | AnchorStyles.Right;
            var butOK = new Button { Text = "OK", DialogResult = DialogResult.OK, Anchor = AnchorStyles.Bottom | AnchorStyles.Right };
            butOK.SetBounds(130, 365, 75, 23);
            var butCancel = new Button { Text = "Cancel", DialogResult = DialogResult.Cancel, Anchor = AnchorStyles.Bottom | AnchorStyles.Right };
            butCancel.SetBounds(215, 365, 75, 23);
            Controls.AddRange(new Control[] { clbValues, butOK, butCancel });
            AcceptButton = butOK;
            CancelButton = butCancel;
        }

        /// <summary>The checked values, in the order shown.</summary>
        public List<string> SelectedItems
        {
            get
            {
                var values = new List<string>();
                foreach (string value in clbValues.CheckedItems)
                    values.Add(value);
                return values;
            }
        }
    }
}
