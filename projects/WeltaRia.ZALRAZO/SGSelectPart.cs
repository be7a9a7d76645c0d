/*
 * Shows a picker for a list of part pieces. The constructor fills a list box with the given
 * SGPiece objects, shown by their PartNumber, and adds OK and Cancel buttons. OK stays disabled
 * until a row is selected. Clicking OK copies the selected piece and its part number into the
 * read-only properties and sets DialogResult to OK, which tells the caller that a choice was made.
 */
using System;
using System.Collections;
using System.Windows.Forms;

namespace WeltaRia.ZALRAZO
{
    /// <summary>Lists the parts it is given by part number; OK takes the one picked.</summary>
    public class SGSelectPart : Form
    {
        public enum Type
        {
            StainedGlass
        }

        private ListBox lstParts;
        private Button btnOK;
        private Button btnCancel;

        public SGSelectPart(ArrayList arlParts, Type ePartType)
        {
            lstParts = new ListBox { Dock = DockStyle.Fill, DisplayMember = "PartNumber" };
            btnOK = new Button { Text = "OK", Dock = DockStyle.Bottom, Enabled = false };
            btnCancel = new Button { Text = "Cancel", Dock = DockStyle.Bottom, DialogResult = DialogResult.Cancel };
            // Every entry must be an SGPiece or the cast in this loop throws. An empty list leaves
            // OK disabled for good.
            foreach(SGPiece oPiece in arlParts)
                lstParts.Items.Add(oPiece);
            lstParts.SelectedIndexChanged += delegate { btnOK.Enabled = lstParts.SelectedIndex >= 0; };
            btnOK.Click += delegate
            {
                SelectedPiece = lstParts.SelectedItem;
                SelectedPartNumber = ((SGPiece)SelectedPiece).PartNumber;
                DialogResult = DialogResult.OK;
            };
            Text = "Select " + ePartType;
            Controls.Add(lstParts);
            Controls.Add(btnOK);
            Controls.Add(btnCancel);
            AcceptButton = btnOK;
            CancelButton = btnCancel;
        }

        public string SelectedPartNumber { get; private set; }
        public object SelectedPiece { get; private set; }
    }
}
