using System;
using System.Drawing;
using System.Windows.Forms;
using TormeVex;
using WeltaRia.BraberenResources;
using ZALDETIA.ApplicationObject;

namespace WeltaRia.ClientApplication
{
    /// <summary>Shows a text, such as a quote's XML, read-only.</summary>
    public class FormViewMessage : Form
    {
        public FormViewMessage(string Message)
        {
            ClientSize = new Size(700, 500);
            Controls.Add(new TextBox { Multiline = true, ReadOnly = true, ScrollBars = ScrollBars.Both, WordWrap = false, Dock = DockStyle.Fill, Text = Message });
        }
    }

    /// <summary>A dialog with a list and OK, Cancel and the given buttons under it.</summary>
    public class ListDialog : Form
    {
        protected readonly ListView m_oList = new ListView { Dock = DockStyle.Fill, View = View.Details, FullRowSelect = true, MultiSelect = false };
        protected readonly FlowLayoutPanel m_oButtons = new FlowLayoutPanel { Dock = DockStyle.Bottom, Height = 36, FlowDirection = FlowDirection.RightToLeft };

        protected ListDialog(Icon Icon, string Title, params string[] Columns)
        {
            this.Icon = Icon;
            Text = Title;
            ClientSize = new Size(700, 400);
            foreach (string sColumn in Columns)
                m_oList.Columns.Add(sColumn, 120);
            Button oClose = new Button { Text = "Close", DialogResult = DialogResult.OK };
            m_oButtons.Controls.Add(oClose);
            Controls.Add(m_oList);
            Controls.Add(m_oButtons);
            AcceptButton = oClose;
        }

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
            LoadViews();
        }

        private void LoadViews()
        {
            m_oList.Items.Clear();
            foreach (BraberenViewDB oView in AppObject.RemoteDataAccessSQL.GetAllBraberenViews(false))
                m_oList.Items.Add(new ListViewItem(new[] { oView.Name, oView.Description, oView.BraberenViewType.ToString(), oView.IsDefault ? "Yes" : "" }) { Tag = oView });
        }

        private void SetDefault_Click(object sender, EventArgs e)
        {
            if (m_oList.SelectedItems.Count == 0)
                return;
            BraberenViewDB oView = (BraberenViewDB)m_oList.SelectedItems[0].Tag;
            AppObject.RemoteDataAccessSQL.SetBraberenviewDefaultFlag(oView.ViewID, oView.BraberenViewType, true);
            LoadViews();
        }
    }

    /// <summary>The server's fax queue of the chosen status.</summary>
    public class FormFaxStatus : ListDialog
    {
        private readonly clsApplicationObject AppObject;
        private readonly ComboBox m_oStatus = new ComboBox { DropDownStyle = ComboBoxStyle.DropDownList, Dock = DockStyle.Top };

        public FormFaxStatus(Icon Icon, clsApplicationObject AppObject)
            : base(Icon, "Fax Queue", "Queued", "Sent", "Fax number", "E-mail", "Tries", "Error")
        {
            this.AppObject = AppObject;
            m_oStatus.DataSource = Enum.GetValues(typeof(FaxStatuses));
            Controls.Add(m_oStatus);
            m_oStatus.SelectedIndexChanged += delegate { LoadQueue(); };
            Load += delegate { LoadQueue(); };
        }

        private void LoadQueue()
        {
            m_oList.Items.Clear();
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
            ClientSize = new Size(320, 110);
            Button oOK = new Button { Text = "OK", Dock = DockStyle.Bottom };
            oOK.Click += OK_Click;
            Controls.Add(m_oConfirm);
            Controls.Add(new Label { Text = "Confirm password", Dock = DockStyle.Top });
            Controls.Add(m_oPassword);
            Controls.Add(new Label { Text = "New password", Dock = DockStyle.Top });
            Controls.Add(oOK);
            AcceptButton = oOK;
        }

        private void OK_Click(object sender, EventArgs e)
        {
            if (m_oPassword.Text != m_oConfirm.Text)
            {
                ZALDETIABox.Show(Strings.PasswordsDoNotMatch, Text);
                return;
            }
            AppObject.LocalDataAccess.SetLocalDBPassword(m_oPassword.Text);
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
            ClientSize = new Size(320, 110);
            m_oProjectName.Text = ProjectName;
            m_oQuoteName.Text = QuoteName;
            Button oOK = new Button { Text = "OK", Dock = DockStyle.Bottom, DialogResult = DialogResult.OK };
            Controls.Add(m_oQuoteName);
            Controls.Add(new Label { Text = "Quote name", Dock = DockStyle.Top });
            Controls.Add(m_oProjectName);
            Controls.Add(new Label { Text = "Project name", Dock = DockStyle.Top });
            Controls.Add(oOK);
            AcceptButton = oOK;
        }

        public string ProjectName { get { return m_oProjectName.Text; } }
        public string QuoteName { get { return m_oQuoteName.Text; } }
    }
}
