using System;
using System.Threading;
using System.Windows.Forms;
using TormeVex;

namespace ZALDETIA.AdministrativeUI
{
    public partial class formNewClient
    {
        /// <summary>
        /// Written from its caller (CheckForDuplicateClient): runs on a pool thread while the box is shown,
        /// asks the server for the clients the one being saved may repeat (its configured duplicate check fields), keeps
        /// them in m_oDuplicateClients, then closes the box on its own thread once it is shown. A check the server cannot
        /// make finds no duplicates, so the save goes on and reports its own error.
        /// </summary>
        private void CheckForDuplicateClientThreaded(object state)
        {
            ZALDETIAThreadBox5 threadDialog = (ZALDETIAThreadBox5)state;
            DuplicateClientList duplicates = null;
            try
            {
                duplicates = m_RDA.CheckForDuplicateClients(m_CurrentEditClient);
            }
            catch (Exception)
            {
            }
            m_oDuplicateClients = duplicates ?? new DuplicateClientList();

            while (!threadDialog.UICreated && !threadDialog.Canceled)
            {
                Thread.Sleep(10);
            }
            RunDelegateOnThreadedUI(threadDialog, new MethodInvoker(threadDialog.Close), null);
        }
    }
}
