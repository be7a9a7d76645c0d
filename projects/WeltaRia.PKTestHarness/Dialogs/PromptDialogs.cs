using System.Drawing;
using System.Windows.Forms;

namespace WeltaRia.PKTestHarness
{
    /// <summary>
    /// The harness's prompts for one value (the harness reads the value after OK): a label and a box for
    /// each field, OK and Cancel. OK is refused while a number field holds no whole number (the
    /// callers read it as one).
    /// </summary>
    public class FormPromptBase : Form
    {
        private readonly TableLayoutPanel m_oFields = new TableLayoutPanel { Dock = DockStyle.Top, AutoSize = true, ColumnCount = 2, Padding = new Padding(8) };

        protected FormPromptBase(string title)
        {
            Text = title;
            FormBorderStyle = FormBorderStyle.FixedDialog;
            StartPosition = FormStartPosition.CenterParent;
            MinimizeBox = MaximizeBox = ShowInTaskbar = false;
            ClientSize = new Size(360, 130);
            Button ok = new Button { Text = "OK", DialogResult = DialogResult.OK, Anchor = AnchorStyles.Bottom | AnchorStyles.Right, Location = new System.Drawing.Point(192, 96) };
            Button cancel = new Button { Text = "Cancel", DialogResult = DialogResult.Cancel, Anchor = AnchorStyles.Bottom | AnchorStyles.Right, Location = new System.Drawing.Point(276, 96) };
            Controls.Add(m_oFields);
            Controls.Add(ok);
            Controls.Add(cancel);
            AcceptButton = ok;
            CancelButton = cancel;
        }

        protected TextBox AddField(string label)
        {
            TextBox box = new TextBox { Width = 200 };
            m_oFields.Controls.Add(new Label { Text = label, AutoSize = true, Anchor = AnchorStyles.Left });
            m_oFields.Controls.Add(box);
            return box;
        }

        /// <summary>The box's whole number (0 before it holds one).</summary>
        protected int ReadNumber(TextBox box)
        {
            int value;
            return int.TryParse(box.Text.Trim(), out value) ? value : 0;
        }

        protected override void OnFormClosing(FormClosingEventArgs e)
        {
            if (DialogResult == DialogResult.OK && !IsValid())
            {
                e.Cancel = true;
            }
            base.OnFormClosing(e);
        }

        protected virtual bool IsValid()
        {
            return true;
        }

        protected static bool IsNumber(TextBox box)
        {
            int value;
            return int.TryParse(box.Text.Trim(), out value);
        }
    }

    /// <summary>Asks for the number of a saved PK test case to load.</summary>
    public class FormEnterTestCaseNumber : FormPromptBase
    {
        private readonly TextBox m_oTestCase;

        public FormEnterTestCaseNumber() : base("Load Test Case")
        {
            m_oTestCase = AddField("Test case number");
        }

        public int TestCaseNumber { get { return ReadNumber(m_oTestCase); } }

        protected override bool IsValid()
        {
            return IsNumber(m_oTestCase);
        }
    }

    /// <summary>Asks for a quote's number and the number of its line to load.</summary>
    public class FormEnterLineNumber : FormPromptBase
    {
        private readonly TextBox m_oQuote;
        private readonly TextBox m_oLine;

        public FormEnterLineNumber() : base("Load Quote Line")
        {
            m_oQuote = AddField("Quote number");
            m_oLine = AddField("Line number");
        }

        public string QuoteNumber { get { return m_oQuote.Text.Trim(); } }

        public int LineNumber { get { return ReadNumber(m_oLine); } }

        protected override bool IsValid()
        {
            return IsNumber(m_oLine);
        }
    }

    /// <summary>Asks for the part number of a configured part: to save the line under it, or to load it.</summary>
    public class FormPartNumberPrompt : FormPromptBase
    {
        private readonly TextBox m_oPartNumber;

        public FormPartNumberPrompt(bool forSave) : base(forSave ? "Save Configured Part" : "Load Configured Part")
        {
            m_oPartNumber = AddField("Part number");
        }

        public string PartNumber { get { return m_oPartNumber.Text.Trim(); } }
    }
}
