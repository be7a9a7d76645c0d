/*
 * Displays an XML string in an embedded web browser by writing it to a temporary .xml file and
 * navigating to that file. Initialize first deletes the previous file and checks that the string
 * parses. It then writes the file with an encoding that matches the XML declaration.
 * InitializedSuccessfully becomes true only when every step finishes. Any exception is swallowed
 * and leaves the flag false. Dispose deletes the last file.
 */
using System;
using System.ComponentModel;
using System.IO;
using System.Windows.Forms;
using System.Xml;
using AxSHDocVw;

namespace WeltaRia.PKTestHarness
{
    public class ViewXmlControl : UserControl
    {
        private AxWebBrowser axWebBrowser1;

        string m_sTempFile;
        /// <summary>
        /// Read through InitializedSuccessfully; it reports only the most recent Initialize call.
        /// </summary>
        bool m_InitSuccess = false;

        Container components;

        public ViewXmlControl()
        {
            InitializeComponent();
        }

        public void Initialize(string XML)
        {
            // Cleared first so that a failed call never reports an earlier success.
            m_InitSuccess = false;
            DeleteTempFile();
            try
            {
                // Throws an exception if the XML cannot be loaded.
                var XMLDoc = new XmlDocument();
                // Parsing serves only as a check, because the original string, not the parsed
                // document, is what gets written.
                XMLDoc.LoadXml(XML);

                // A new GUID path is made on each call unless the previous delete failed, in which
                // case the old path is reused and overwritten.
                if (m_sTempFile == null)
                    m_sTempFile = Path.GetTempPath() + Guid.NewGuid() + ".xml";
                // This is null when the document has no declaration, which selects UTF-8.
                var decl = XMLDoc.FirstChild as XmlDeclaration;
                // A declaration such as encoding="UTF-16" selects Encoding.Unicode, which writes a
                // byte-order mark. Any other case writes UTF-8 with no byte-order mark.
                var sw = new StreamWriter(m_sTempFile, false,
                    decl != null && decl.Encoding.StartsWith("utf-16", StringComparison.OrdinalIgnoreCase)
                        ? System.Text.Encoding.Unicode
                        : new System.Text.UTF8Encoding(false));
                sw.Write(XML);
                sw.Close();

                object oTemp = null;
                // The four optional browser arguments are passed as null references.
                axWebBrowser1.Navigate(m_sTempFile, ref oTemp, ref oTemp, ref oTemp, ref oTemp);

                m_InitSuccess = true;
            }
            catch
            {
            }
        }

        public bool InitializedSuccessfully
        {
            get { return m_InitSuccess; }
        }

        #region Component Designer generated code

        /// <summary>
        /// Required method for Designer support - do not modify
        /// the contents of this method with the code editor.
        /// </summary>
        private void InitializeComponent()
        {
            var resources = new System.ComponentModel.ComponentResourceManager(typeof(ViewXmlControl));
            this.axWebBrowser1 = new AxSHDocVw.AxWebBrowser();
            ((System.ComponentModel.ISupportInitialize)(this.axWebBrowser1)).BeginInit();
            this.SuspendLayout();
            // 
            // axWebBrowser1
            // 
            resources.ApplyResources(this.axWebBrowser1, "axWebBrowser1");
            this.axWebBrowser1.OcxState = ((System.Windows.Forms.AxHost.State)(resources.GetObject("axWebBrowser1.OcxState")));
            // 
            // ViewXmlControl
            // 
            resources.ApplyResources(this, "$this");
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.Controls.Add(this.axWebBrowser1);
            this.Name = "ViewXmlControl";
            ((System.ComponentModel.ISupportInitialize)(this.axWebBrowser1)).EndInit();
            this.ResumeLayout(false);
        }

        #endregion

        /// <summary>
        /// The path is cleared only after a successful delete, so a failed delete keeps it for
        /// reuse.
        /// </summary>
        private void DeleteTempFile()
        {
            if (m_sTempFile != null)
            {
                try
                {
                    File.Delete(m_sTempFile);
                    m_sTempFile = null;
                }
                catch
                {
                }
            }
        }

        protected override void Dispose(bool disposing)
        {
            // Runs on both explicit disposal and finalization, so the temp file is removed either
            // way.
            DeleteTempFile();
            if (disposing)
            {
                axWebBrowser1.Dispose();

                if (components != null)
                {
                    components.Dispose();
                }
            }
            base.Dispose(disposing);
        }
    }
}
