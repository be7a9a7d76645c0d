// Stand-in for the browser control's ActiveX wrapper (AxSHDocVw.AxWebBrowser, not served): what
// the PK test harness's ViewXmlControl calls, the page shown by Windows Forms' WebBrowser.
using System.ComponentModel;
using System.Windows.Forms;

namespace AxSHDocVw
{
    public class AxWebBrowser : WebBrowser, ISupportInitialize
    {
        /// <summary>The ActiveX control's saved state; the stand-in keeps none.</summary>
        public AxHost.State OcxState { get; set; }

        public void BeginInit() { }

        public void EndInit() { }

        /// <summary>Shows the page at the address; the flags, target frame, post data and headers are not read.</summary>
        public void Navigate(string url, ref object flags, ref object targetFrameName, ref object postData, ref object headers)
        {
            Navigate(url);
        }
    }
}
