using System;
using System.Drawing;
using System.IO;
using System.Windows.Forms;
using TormeVex.Quotation;

namespace WeltaRia
{
    /// <summary>
    /// The built-in special order form of a line (plainest working form): the special order comment, written
    /// on OK to the line's first line item, or to all of them when the brand sets the comments on the child
    /// lines; where the brand allows custom drawings, a drawing file chosen is attached to the line on OK.
    /// </summary>
    public class FormSpecialOrder : Form
    {
        private readonly clsLineItemMaster lineItemMaster;
        private readonly bool allowCustomDrawings;
        private readonly bool commentsOnChildLines;
        private readonly TextBox comment = new TextBox { Multiline = true, Dock = DockStyle.Fill };
        private readonly Button drawing = new Button { Text = "Drawing..." };
        private byte[] drawingFile;

        public FormSpecialOrder(Icon formIcon, clsLineItemMaster lineItemMaster, bool allowCustomDrawings, bool commentsOnChildLines)
        {
            this.lineItemMaster = lineItemMaster;
            this.allowCustomDrawings = allowCustomDrawings;
            this.commentsOnChildLines = commentsOnChildLines;
            Text = "Special Order";
            Width = 420;
            Height = 300;
            if (formIcon != null)
            {
                Icon = formIcon;
            }
            var ok = new Button { Text = "OK", DialogResult = DialogResult.OK };
            ok.Click += (s, e) => Save();
            var cancel = new Button { Text = "Cancel", DialogResult = DialogResult.Cancel };
            drawing.Click += (s, e) => AttachDrawing();
            var buttons = new FlowLayoutPanel { Dock = DockStyle.Bottom, FlowDirection = FlowDirection.RightToLeft, Height = 36 };
            buttons.Controls.AddRange(new Control[] { cancel, ok, drawing });
            Controls.Add(comment);
            Controls.Add(buttons);
            AcceptButton = ok;
            CancelButton = cancel;
        }

        /// <summary>Shows the line's comment, and the drawing button only where custom drawings are allowed.</summary>
        public void Initialize()
        {
            drawing.Visible = allowCustomDrawings;
            comment.Text = lineItemMaster.LineItems.Count > 0 ? lineItemMaster.LineItems[0].Comment : string.Empty;
        }

        private void Save()
        {
            int count = commentsOnChildLines ? lineItemMaster.LineItems.Count : Math.Min(1, lineItemMaster.LineItems.Count);
            for (int i = 0; i < count; i++)
            {
                lineItemMaster.LineItems[i].Comment = comment.Text;
            }
            if (drawingFile != null)
            {
                lineItemMaster.SpecialUnitDrawingNative = drawingFile;
                lineItemMaster.SpecialUnitDrawingSet = true;
            }
        }

        private void AttachDrawing()
        {
            using (var dialog = new OpenFileDialog())
            {
                if (dialog.ShowDialog(this) == DialogResult.OK)
                {
                    drawingFile = File.ReadAllBytes(dialog.FileName);
                }
            }
        }
    }
}
