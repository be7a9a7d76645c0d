using System;
using System.Windows.Forms;
using TormeVex;
using WeltaRia.ProgrammingPoints;
using ZALDETIA.ApplicationObject;

namespace WeltaRia.ClientApplication
{
    /// <summary>
    /// The quoting client's main window (part 071's pieces hold its quote callbacks and menu handlers):
    /// the signed-in application object, the programming points, and the vendor's remoting host,
    /// started when the configuration allows the client to be driven by a vendor's system.
    /// </summary>
    public partial class Form1 : Form
    {
        private readonly clsApplicationObject AppObject;
        private readonly AProgrammingPoints m_oProgrammingPoints;
        private VendorRemoteHost m_oVendorHost;

        public Form1(clsApplicationObject AppObject, AProgrammingPoints ProgrammingPoints)
        {
            this.AppObject = AppObject;
            m_oProgrammingPoints = ProgrammingPoints;
            InitializeComponent();
            if (AppObject.AppConfig.AllowUsageAsVendorSystem)
            {
                m_oVendorHost = new VendorRemoteHost(AppObject, LoginState.Authenticated, m_oProgrammingPoints);
                m_oVendorHost.Initalize();
            }
        }

        private void InitializeComponent()
        {
            this.SuspendLayout();
            this.ClientSize = new System.Drawing.Size(1024, 700);
            this.Name = "Form1";
            this.Text = string.IsNullOrEmpty(AppObject.AppConfig.ApplicationName) ? "ParadigmPlus" : AppObject.AppConfig.ApplicationName;
            this.FormClosed += new FormClosedEventHandler(this.Form1_FormClosed);
            this.ResumeLayout(false);
        }

        private void Form1_FormClosed(object sender, FormClosedEventArgs e)
        {
            if (m_oVendorHost != null)
                m_oVendorHost.Dispose();
        }
    }
}
