using System;
using System.Collections.Generic;
using System.Drawing;
using System.Linq;
using System.Windows.Forms;

namespace WeltaRiaEditor
{
    /// <summary>
    /// A quick code's fields, which the editor's QuickCode screen hands in and reads back (written
    /// from its calls): the code, description and product tree image, and for a single
    /// window set code its window set (the brand's window sets), number wide and stop at layout;
    /// a fully configured code keeps the unit XML and drawing it was handed, so only a code that
    /// holds a unit can be fully configured. OK needs a code, and a window set for a single
    /// window set code.
    /// </summary>
    public class AddQuickCode : Form
    {
        private readonly TextBox txtCode = new TextBox();
        private readonly TextBox txtDescription = new TextBox();
        private readonly TextBox txtProductTreeImage = new TextBox();
        private readonly ComboBox cboType = new ComboBox { DropDownStyle = ComboBoxStyle.DropDownList };
        private readonly ComboBox cboWindowSet = new ComboBox { DropDownStyle = ComboBoxStyle.DropDownList };
        private readonly NumericUpDown nudNumberWide = new NumericUpDown { Minimum = 1, Maximum = 99 };
        private readonly CheckBox chkStopAtLayout = new CheckBox { Text = "Stop At Layout" };

        public AddQuickCode(EditorAppObject appObject, bool edit, Icon formIcon)
        {
            Icon = formIcon;
            Text = edit ? "Edit Quick Code" : "Add Quick Code";
            ClientSize = new Size(400, 260);
            int top = 10;
            foreach (var field in new (string, Control)[] { ("Code", txtCode), ("Description", txtDescription), ("Product Tree Image", txtProductTreeImage),
                ("Type", cboType), ("Window Set", cboWindowSet), ("Number Wide", nudNumberWide), ("", chkStopAtLayout) })
            {
                var label = new Label { Text = field.Item1 };
                label.SetBounds(10, top + 3, 120, 20);
                field.Item2.SetBounds(135, top, 250, 21);
                Controls.AddRange(new[] { label, field.Item2 });
                top += 28;
            }
            cboType.Items.AddRange(new object[] { QuickCodeTypes.SingleWindowset, QuickCodeTypes.FullyConfigured });
            cboType.SelectedIndex = 0;
            cboType.SelectedIndexChanged += (s, e) => cboWindowSet.Enabled = nudNumberWide.Enabled = chkStopAtLayout.Enabled = QuickCodeType != QuickCodeTypes.FullyConfigured;
            cboWindowSet.Items.AddRange(appObject.DataAccess.GetAllWindowSets(false).Cast<object>().ToArray());
            var butOK = new Button { Text = "OK" };
            butOK.SetBounds(220, 225, 75, 23);
            butOK.Click += butOK_Click;
            var butCancel = new Button { Text = "Cancel", DialogResult = DialogResult.Cancel };
            butCancel.SetBounds(310, 225, 75, 23);
            Controls.AddRange(new Control[] { butOK, butCancel });
            AcceptButton = butOK;
            CancelButton = butCancel;
        }

        public string Code { get { return txtCode.Text; } set { txtCode.Text = value; } }

        public string Description { get { return txtDescription.Text; } set { txtDescription.Text = value; } }

        public string ProductTreeImage { get { return txtProductTreeImage.Text; } set { txtProductTreeImage.Text = value; } }

        public int NumberWide { get { return (int)nudNumberWide.Value; } set { nudNumberWide.Value = Math.Max(nudNumberWide.Minimum, value); } }

        public bool StopAtLayout { get { return chkStopAtLayout.Checked; } set { chkStopAtLayout.Checked = value; } }

        /// <summary>The chosen window set's ID, 0 without one.</summary>
        public int WSID
        {
            get { return (cboWindowSet.SelectedItem as WindowSet)?.WindowSetID ?? 0; }
            set { cboWindowSet.SelectedItem = cboWindowSet.Items.OfType<WindowSet>().FirstOrDefault(w => w.WindowSetID == value); }
        }

        /// <summary>A fully configured code's unit; setting one lets the code be fully configured.</summary>
        public string UnitXML { get; set; }

        public Image Drawing { get; set; }

        public QuickCodeTypes QuickCodeType
        {
            get { return (QuickCodeTypes)cboType.SelectedItem; }
            set
            {
                if (value == QuickCodeTypes.FullyConfigured && string.IsNullOrEmpty(UnitXML))
                    return;
                cboType.SelectedItem = value == QuickCodeTypes.FullyConfigured ? value : QuickCodeTypes.SingleWindowset;
            }
        }

        private void butOK_Click(object sender, EventArgs e)
        {
            if (string.IsNullOrWhiteSpace(Code))
                MessageBox.Show(this, Strings.ThisFieldIsRequired, "Code");
            else if (QuickCodeType == QuickCodeTypes.FullyConfigured && string.IsNullOrEmpty(UnitXML))
                MessageBox.Show(this, Strings.ThisFieldIsRequired, "Unit");
            else if (QuickCodeType != QuickCodeTypes.FullyConfigured && WSID == 0)
                MessageBox.Show(this, Strings.ThisFieldIsRequired, "Window Set");
            else
                DialogResult = DialogResult.OK;
        }
    }
}
