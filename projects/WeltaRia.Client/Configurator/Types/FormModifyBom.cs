using System;
using System.Drawing;
using System.Windows.Forms;

namespace WeltaRia
{
    /// <summary>
    /// The configurator's BOM editor for a configured unit: the serialized BOM in an editable box; OK
    /// hands back the edited serialization (XML), Cancel leaves it as it was.
    /// </summary>
    public class FormModifyBom : Form
    {
        private readonly TextBox bom = new TextBox { Dock = DockStyle.Fill, Multiline = true, AcceptsReturn = true, ScrollBars = ScrollBars.Both, WordWrap = false };

        public FormModifyBom(Icon formIcon, string bomXml)
        {
            Text = "Modify BOM";
            Width = 640;
            Height = 520;
            if (formIcon != null)
            {
                Icon = formIcon;
            }

            bom.Text = bomXml;
            var ok = new Button { Text = "OK", DialogResult = DialogResult.OK };
            var cancel = new Button { Text = "Cancel", DialogResult = DialogResult.Cancel };
            var buttons = new FlowLayoutPanel { Dock = DockStyle.Bottom, FlowDirection = FlowDirection.RightToLeft, Height = 36 };
            buttons.Controls.AddRange(new Control[] { cancel, ok });
            Controls.Add(bom);
            Controls.Add(buttons);
            AcceptButton = ok;
            CancelButton = cancel;
        }

        public string XML { get { return bom.Text; } }
    }

    /// <summary>The special order BOM editor of a line item (the single-level BOM): the same editor, handing back BillOfMaterials.</summary>
    public class FormSpecialOrderBOMMain : FormModifyBom
    {
        public FormSpecialOrderBOMMain(Icon formIcon, string billOfMaterials, Guid lineItemID)
            : base(formIcon, billOfMaterials)
        {
            Text = "Special Order BOM";
        }

        public string BillOfMaterials { get { return XML; } }
    }
}
