/*
 * Builds the client's dialogs in code: a read-only text viewer, a list dialog base with two
 * server-backed lists (Braberen views and the fax queue), and forms for the local database
 * password, a new quote's names, an alternate's options and a new template. Each constructor
 * creates and docks its controls. The caller shows the form modally, checks DialogResult, then
 * reads the form's properties. Docked controls are added in reverse of their on-screen order,
 * because WinForms docks the last-added control first. FormCreateTemplate also needs Initialize
 * before its OK can save.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Drawing;
using System.Windows.Forms;
using TormeVex;
using TormeVex.Quotation;
using WeltaRia.BraberenResources;
using ZALDETIA.ApplicationObject;

namespace WeltaRia.ClientApplication
{
    /// <summary>Shows a text, such as a quote's XML, read-only.</summary>
    public class FormViewMessage : Form
    {
        public FormViewMessage(string Message)
        {
            // The whole message goes into one text box with no length limit; only vertical
            // scrolling is offered because the lines wrap.
            ClientSize = new Size(700, 500);
            // Wrapped: under Mono a text box lays out an unwrapped line of a quote's XML (one line, thousands of characters) for half a minute or more.
            Controls.Add(new TextBox { Multiline = true, ReadOnly = true, ScrollBars = ScrollBars.Vertical, Dock = DockStyle.Fill, Text = Message });
            // Its own way out (Close, Escape): without a window manager, as under Xvfb, a form has no close box.
            CancelButton = new Button { Text = "Close", Dock = DockStyle.Bottom, DialogResult = DialogResult.Cancel };
            // CancelButton is typed as IButtonControl, so it is cast back to a control to be
            // added. Escape or a click returns Cancel and closes the modal form.
            Controls.Add((Button)CancelButton);
        }
    }

    /// <summary>A dialog with a list and OK, Cancel and the given buttons under it.</summary>
    public class ListDialog : Form
    {
        /// <summary>
        /// Single selection means SetDefault_Click only ever reads SelectedItems[0].
        /// </summary>
        protected readonly ListView m_oList = new ListView { Dock = DockStyle.Fill, View = View.Details, FullRowSelect = true, MultiSelect = false };
        /// <summary>
        /// Right-to-left flow puts the first-added Close at the right edge, and places each button
        /// from AddButton to the left of the one before.
        /// </summary>
        protected readonly FlowLayoutPanel m_oButtons = new FlowLayoutPanel { Dock = DockStyle.Bottom, Height = 36, FlowDirection = FlowDirection.RightToLeft };

        /// <summary>
        /// Each column is 120 pixels wide. The Columns order must match the order in which
        /// subclasses fill each row's subitems.
        /// </summary>
        protected ListDialog(Icon Icon, string Title, params string[] Columns)
        {
            this.Icon = Icon;
            Text = Title;
            ClientSize = new Size(700, 400);
            foreach (string sColumn in Columns)
                m_oList.Columns.Add(sColumn, 120);
            // Close carries DialogResult.OK and is the AcceptButton, so both Enter and a click end
            // the dialog with OK.
            Button oClose = new Button { Text = "Close", DialogResult = DialogResult.OK };
            m_oButtons.Controls.Add(oClose);
            Controls.Add(m_oList);
            Controls.Add(m_oButtons);
            AcceptButton = oClose;
        }

        /// <summary>
        /// These buttons have no DialogResult, so clicking one runs its handler and leaves the
        /// dialog open.
        /// </summary>
        protected void AddButton(string Text, EventHandler Click)
        {
            Button oButton = new Button { Text = Text, AutoSize = true };
            oButton.Click += Click;
            m_oButtons.Controls.Add(oButton);
        }
    }

    /// <summary>The server's Braberen views (the project grid's layouts); the selected one can be made its type's default.</summary>
    public class ManageBraberenViews : ListDialog
    {
        private readonly clsApplicationObject AppObject;

        public ManageBraberenViews(Icon Icon, clsApplicationObject AppObject)
            : base(Icon, "Braberen Views", "Name", "Description", "Type", "Default")
        {
            this.AppObject = AppObject;
            AddButton("Set Default", SetDefault_Click);
            // The list is filled once here from the server and again after each Set Default.
            LoadViews();
        }

        private void LoadViews()
        {
            m_oList.Items.Clear();
            // Each row's Tag keeps its BraberenViewDB so SetDefault_Click can read the view's ID
            // and type back.
            foreach (BraberenViewDB oView in AppObject.RemoteDataAccessSQL.GetAllBraberenViews(false))
                m_oList.Items.Add(new ListViewItem(new[] { oView.Name, oView.Description, oView.BraberenViewType.ToString(), oView.IsDefault ? "Yes" : "" }) { Tag = oView });
        }

        private void SetDefault_Click(object sender, EventArgs e)
        {
            // With nothing selected the click does nothing.
            if (m_oList.SelectedItems.Count == 0)
                return;
            BraberenViewDB oView = (BraberenViewDB)m_oList.SelectedItems[0].Tag;
            // The list is reloaded afterwards so the Default column shows the flags as the server
            // now holds them.
            AppObject.RemoteDataAccessSQL.SetBraberenviewDefaultFlag(oView.ViewID, oView.BraberenViewType, true);
            LoadViews();
        }
    }

    /// <summary>The server's fax queue of the chosen status.</summary>
    public class FormFaxStatus : ListDialog
    {
        private readonly clsApplicationObject AppObject;
        /// <summary>
        /// DropDownList lets the user pick only one of the listed enum values, never free text.
        /// </summary>
        private readonly ComboBox m_oStatus = new ComboBox { DropDownStyle = ComboBoxStyle.DropDownList, Dock = DockStyle.Top };

        public FormFaxStatus(Icon Icon, clsApplicationObject AppObject)
            : base(Icon, "Fax Queue", "Queued", "Sent", "Fax number", "E-mail", "Tries", "Error")
        {
            this.AppObject = AppObject;
            // Added after the list and the button panel, so it is docked first and sits above the
            // filled list.
            Controls.Add(m_oStatus);
            // Binding the values selects the first one. The change handler is attached only after
            // this, so the first query comes from the Load handler. After that, each pick in the
            // combo box queries the server again.
            m_oStatus.DataSource = Enum.GetValues(typeof(FaxStatuses));
            m_oStatus.SelectedIndexChanged += delegate { LoadQueue(); };
            Load += delegate { LoadQueue(); };
        }

        private void LoadQueue()
        {
            m_oList.Items.Clear();
            // SelectedItem holds the boxed enum value bound above, so the cast back to FaxStatuses
            // cannot fail while the list is bound.
            foreach (FaxQueueData oFax in AppObject.RemoteDataAccessSQL.GetFaxQueueForDisplay(Guid.Empty, (FaxStatuses)m_oStatus.SelectedItem))
                m_oList.Items.Add(new ListViewItem(new[] { oFax.QueueDate.ToString(), oFax.SentDate.ToString(), oFax.FaxNumber, oFax.Email, oFax.TryCount.ToString(), oFax.ErrorMessage }));
        }
    }

    /// <summary>Sets the password of the local database (Braberen's own file).</summary>
    public class FormSetLocalDBPwd : Form
    {
        private readonly clsApplicationObject AppObject;
        private readonly TextBox m_oPassword = new TextBox { UseSystemPasswordChar = true, Dock = DockStyle.Top };
        private readonly TextBox m_oConfirm = new TextBox { UseSystemPasswordChar = true, Dock = DockStyle.Top };

        public FormSetLocalDBPwd(clsApplicationObject AppObject, Icon Icon)
        {
            this.AppObject = AppObject;
            this.Icon = Icon;
            Text = "Set Local Database Password";
            ClientSize = new Size(320, 135);
            Button oOK = new Button { Text = "OK", Dock = DockStyle.Bottom };
            oOK.Click += OK_Click;
            Controls.Add(m_oConfirm);
            Controls.Add(new Label { Text = "Confirm password", Dock = DockStyle.Top });
            Controls.Add(m_oPassword);
            Controls.Add(new Label { Text = "New password", Dock = DockStyle.Top });
            Controls.Add(oOK);
            AcceptButton = oOK;
            CancelButton = new Button { Text = "Cancel", Dock = DockStyle.Bottom, DialogResult = DialogResult.Cancel };
            Controls.Add((Button)CancelButton);
        }

        private void OK_Click(object sender, EventArgs e)
        {
            // On a mismatch the message is shown and the form stays open. Two empty boxes count as
            // matching, so an empty password is passed on.
            if (m_oPassword.Text != m_oConfirm.Text)
            {
                ZALDETIABox.Show(Strings.PasswordsDoNotMatch, Text);
                return;
            }
            AppObject.LocalDataAccess.SetLocalDBPassword(m_oPassword.Text);
            // Setting DialogResult on a modal form closes it, and this happens only once
            // SetLocalDBPassword has returned.
            DialogResult = DialogResult.OK;
        }
    }

    /// <summary>The new-quote form: the new quote's project and quote name.</summary>
    public class FormNewQuote : Form
    {
        private readonly TextBox m_oProjectName = new TextBox { Name = "ProjectName", Dock = DockStyle.Top };
        private readonly TextBox m_oQuoteName = new TextBox { Name = "QuoteName", Dock = DockStyle.Top };

        public FormNewQuote(Icon Icon, string ProjectName, string QuoteName)
        {
            this.Icon = Icon;
            Text = "New Quote";
            ClientSize = new Size(320, 135);
            m_oProjectName.Text = ProjectName;
            m_oQuoteName.Text = QuoteName;
            // OK closes the form through its DialogResult with no checks, so either name may come
            // back empty.
            Button oOK = new Button { Text = "OK", Dock = DockStyle.Bottom, DialogResult = DialogResult.OK };
            Controls.Add(m_oQuoteName);
            Controls.Add(new Label { Text = "Quote name", Dock = DockStyle.Top });
            Controls.Add(m_oProjectName);
            Controls.Add(new Label { Text = "Project name", Dock = DockStyle.Top });
            Controls.Add(oOK);
            AcceptButton = oOK;
            CancelButton = new Button { Text = "Cancel", Dock = DockStyle.Bottom, DialogResult = DialogResult.Cancel };
            Controls.Add((Button)CancelButton);
        }

        /// <summary>
        /// These are read from the text boxes, so the caller must read them before disposing the
        /// form, as Current_RunNewQuoteWorkflow does inside its using block.
        /// </summary>
        public string ProjectName { get { return m_oProjectName.Text; } }
        public string QuoteName { get { return m_oQuoteName.Text; } }
    }
    /// <summary>
    /// The alternate's options: its name and the lines it takes (those preselected,
    /// else all, checked). Nothing shows the global or series changes' page, so the alternate
    /// makes none (ChangeType None).
    /// </summary>
    public class FormAlternateQuote : Form
    {
        private readonly TextBox m_oQuoteName = new TextBox { Name = "QuoteName", Dock = DockStyle.Top };
        private readonly CheckedListBox m_oLines = new CheckedListBox { Name = "Lines", Dock = DockStyle.Fill, CheckOnClick = true };

        public FormAlternateQuote(Icon Icon, clsQuotation Quote, clsApplicationObject AppObject)
        {
            this.Icon = Icon;
            Text = Strings.AlternateQuote;
            ClientSize = new Size(420, 320);
            m_oQuoteName.Text = Quote.QuotationName;
            // Every line starts out checked; PreSelectedLIMs, if set, then narrows the selection.
            foreach (clsLineItemMaster oLine in Quote.LineItemMasters)
                m_oLines.Items.Add(new LineChoice(oLine), true);
            Button oOK = new Button { Text = "OK", Dock = DockStyle.Bottom, DialogResult = DialogResult.OK };
            Controls.Add(m_oLines);
            Controls.Add(m_oQuoteName);
            Controls.Add(new Label { Text = "Quote name", Dock = DockStyle.Top });
            Controls.Add(oOK);
            Controls.Add(new Button { Text = "Cancel", Dock = DockStyle.Bottom, DialogResult = DialogResult.Cancel });
            AcceptButton = oOK;
        }

        /// <summary>Only these lines are checked.</summary>
        public List<Guid> PreSelectedLIMs
        {
            set
            {
                // A line stays checked only if its ID is in the given list; an empty list unchecks
                // every line. Set it after construction and before the form is shown.
                for (int i = 0; i < m_oLines.Items.Count; i++)
                    m_oLines.SetItemChecked(i, value.Contains(((LineChoice)m_oLines.Items[i]).Line.LineItemMasterID));
            }
        }

        public CreateAlternateOptions ChosenOptions
        {
            get
            {
                return new CreateAlternateOptions
                {
                    QuotationName = m_oQuoteName.Text,
                    LineItemMastersToCopy = m_oLines.CheckedItems.Cast<LineChoice>().Select(c => c.Line.LineItemMasterID).ToList(),
                    ChangeType = CreateAlternateOptions.AlternateChangeTypes.None
                };
            }
        }

        private class LineChoice
        {
            public readonly clsLineItemMaster Line;
            public LineChoice(clsLineItemMaster Line) { this.Line = Line; }
            /// <summary>
            /// CheckedListBox displays this text; a line numbered 3 with description Door shows as
            /// "3 Door".
            /// </summary>
            public override string ToString() { return Line.Number + " " + Line.Description; }
        }
    }

    /// <summary>Names the copy's new quote template and saves it on the server.</summary>
    public class FormCreateTemplate : Form
    {
        private readonly TextBox m_oName = new TextBox { Name = "TemplateName", Dock = DockStyle.Top };
        private readonly TextBox m_oDescription = new TextBox { Name = "Description", Dock = DockStyle.Top };
        private readonly CheckBox m_oActive = new CheckBox { Text = "Active", Dock = DockStyle.Top };
        private clsApplicationObject AppObject;
        private clsTemplate m_oTemplate;

        /// <summary>
        /// The form has no data until Initialize runs: OK_Click reads AppObject and m_oTemplate, so
        /// Initialize must come before the form is shown.
        /// </summary>
        public FormCreateTemplate()
        {
            Text = Strings.CreateTemplate;
            ClientSize = new Size(320, 140);
            Button oOK = new Button { Text = "OK", Dock = DockStyle.Bottom };
            oOK.Click += OK_Click;
            Controls.Add(m_oActive);
            Controls.Add(m_oDescription);
            Controls.Add(new Label { Text = "Description", Dock = DockStyle.Top });
            Controls.Add(m_oName);
            Controls.Add(new Label { Text = "Name", Dock = DockStyle.Top });
            Controls.Add(oOK);
            Controls.Add(new Button { Text = "Cancel", Dock = DockStyle.Bottom, DialogResult = DialogResult.Cancel });
            AcceptButton = oOK;
        }

        public void Initialize(clsApplicationObject AppObject, clsTemplate Template, clsQuotation Quote)
        {
            this.AppObject = AppObject;
            m_oTemplate = Template;
            // The name starts as the quote's name, the description starts empty, and Active starts
            // from the template.
            m_oName.Text = Quote.QuotationName;
            m_oActive.Checked = Template.Active;
        }

        private void OK_Click(object sender, EventArgs e)
        {
            // The fields are written onto the caller's template before the save. If SaveTemplate
            // returns false, the template keeps these edits and the form stays open for another
            // try.
            m_oTemplate.Name = m_oName.Text;
            m_oTemplate.Description = m_oDescription.Text;
            m_oTemplate.Active = m_oActive.Checked;
            if (AppObject.RemoteDataAccessSQL.SaveTemplate(m_oTemplate))
                DialogResult = DialogResult.OK;
        }
    }
}
