using System.Drawing;
using System.Windows.Forms;
using TormeVex;
using TormeVex.NameValue;
using TormeVex.Quotation;
using WeltaRia.ProgrammingPoints;
using ZALDETIA.ApplicationObject;
using ZALDETIA.User;

namespace WeltaRia.PKTestHarness
{
    /// <summary>Which of a line's hash codes FormViewUnitHash shows: its drawing's or its whole unit configuration's.</summary>
    public enum HashCodeTypes
    {
        Drawing,
        Unit
    }

    /// <summary>A line's drawing hash code or unit configuration hash code, read-only (the harness's hash code menu items).</summary>
    public class FormViewUnitHash : Form
    {
        public FormViewUnitHash(clsLineItemMaster line, HashCodeTypes type)
        {
            Text = type == HashCodeTypes.Drawing ? "Drawing Hash Code" : "Unit Hash Code";
            ClientSize = new Size(560, 200);
            StartPosition = FormStartPosition.CenterParent;
            string hash = type == HashCodeTypes.Drawing ? line.UnitDrawingHashCode : line.UnitConfigurationHashCode;
            Controls.Add(new TextBox { Multiline = true, ReadOnly = true, ScrollBars = ScrollBars.Both, Dock = DockStyle.Fill, Text = hash ?? string.Empty });
            HarnessWindows.AddClose(this);
        }
    }

    /// <summary>A line item's special order data (its extra data text), edited and handed back on OK.</summary>
    public class SpecialOrderUnitTypes : Form
    {
        private readonly TextBox m_oExtraData = new TextBox { Multiline = true, AcceptsReturn = true, ScrollBars = ScrollBars.Both, WordWrap = false, Dock = DockStyle.Fill };

        public SpecialOrderUnitTypes(Icon icon, string extraData)
        {
            Icon = icon;
            Text = "Special Order Unit Type";
            ClientSize = new Size(560, 360);
            StartPosition = FormStartPosition.CenterParent;
            m_oExtraData.Text = extraData ?? string.Empty;
            Controls.Add(m_oExtraData);
            Controls.Add(HarnessWindows.OkCancel(this));
        }

        public string ExtraData
        {
            get { return m_oExtraData.Text; }
        }
    }

    /// <summary>
    /// The unit tests window (the harness's unit test button): written from its caller, which reads nothing back, so it
    /// shows the brand, user and PK cache it is run for.
    /// </summary>
    public class formUnitTest : Form
    {
        public formUnitTest(PKDataCache pkDataCache, clsUser user, int brandID, clsApplicationObject appObject, bool allBrandsAllowed, AProgrammingPoints programmingPoints, PKToolsConfig toolsConfig)
        {
            Text = "Unit Tests";
            HarnessWindows.ShowSettings(this, "Brand", brandID.ToString(), "User", user == null ? string.Empty : (user.UserFirstName + " " + user.UserLastName).Trim(), "PK cache", pkDataCache == null ? "none" : "in memory");
        }
    }

    /// <summary>
    /// The PK test groups window (the harness's PK test item): written from its caller, which reads nothing back, so it
    /// shows whether brands are filtered.
    /// </summary>
    public class FormGroups : Form
    {
        public FormGroups(Icon icon, clsApplicationObject appObject, bool enableBrandFiltering, AProgrammingPoints programmingPoints)
        {
            Icon = icon;
            Text = "PK Test Groups";
            HarnessWindows.ShowSettings(this, "Brand filtering", enableBrandFiltering.ToString());
        }
    }

    /// <summary>
    /// The nomenclature search data window: written from its caller, which reads nothing back, so it shows the brand,
    /// client and PK version it is run for.
    /// </summary>
    public class FormGenerateNomenclatureSearchData : Form
    {
        private readonly int m_iBrandID;
        private readonly NameGUID m_oClient;
        private readonly ConfiguratorStruct m_oVersion;

        public FormGenerateNomenclatureSearchData(PKDataCache pkDataCache, clsUser user, NameGUID client, ConfiguratorStruct version, int brandID, PKToolsConfig toolsConfig, clsApplicationObject appObject)
        {
            m_iBrandID = brandID;
            m_oClient = client;
            m_oVersion = version;
            Text = "Nomenclature Search Data";
        }

        public void Initialize()
        {
            HarnessWindows.ShowSettings(this, "Brand", m_iBrandID.ToString(), "Client", m_oClient == null ? string.Empty : m_oClient.Name, "PK version", m_oVersion == null ? string.Empty : m_oVersion.PKVersion.ToString());
        }
    }

    internal static class HarnessWindows
    {
        /// <summary>OK and Cancel at the window's foot.</summary>
        internal static Control OkCancel(Form form)
        {
            FlowLayoutPanel buttons = new FlowLayoutPanel { Dock = DockStyle.Bottom, FlowDirection = FlowDirection.RightToLeft, Height = 34 };
            Button ok = new Button { Text = "OK", DialogResult = DialogResult.OK };
            Button cancel = new Button { Text = "Cancel", DialogResult = DialogResult.Cancel };
            buttons.Controls.Add(cancel);
            buttons.Controls.Add(ok);
            form.AcceptButton = ok;
            form.CancelButton = cancel;
            return buttons;
        }

        /// <summary>The window's settings (name, value pairs) in a read-only list, with a Close button.</summary>
        internal static void ShowSettings(Form form, params string[] nameValues)
        {
            form.ClientSize = new Size(420, 220);
            form.StartPosition = FormStartPosition.CenterParent;
            ListView list = new ListView { View = View.Details, Dock = DockStyle.Fill };
            list.Columns.Add("Setting", 160);
            list.Columns.Add("Value", 240);
            for (int i = 0; i + 1 < nameValues.Length; i += 2)
                list.Items.Add(new ListViewItem(new[] { nameValues[i], nameValues[i + 1] }));
            form.Controls.Add(list);
            AddClose(form);
        }

        /// <summary>A Close button at the window's foot, also on Escape: without a window manager (Xvfb) a window has no close box.</summary>
        internal static void AddClose(Form form)
        {
            Button close = new Button { Text = "Close", DialogResult = DialogResult.Cancel, Dock = DockStyle.Bottom };
            form.CancelButton = close;
            form.Controls.Add(close);
        }
    }
}
