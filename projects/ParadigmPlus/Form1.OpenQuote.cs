using System;
using System.Collections;
using System.Windows.Forms;
using TormeVex.Quotation;
using WeltaRia.ProgrammingPoints;

namespace WeltaRia.ClientApplication
{
    /// <summary>
    /// Form1's open and new quote (written from their callers in Form1's copy and
    /// alternate, the project tree and the vendor's remoting host).
    /// </summary>
    public partial class Form1
    {
        /// <summary>A quote opens on screen unless a vendor's system is running a function on the client.</summary>
        private bool CanOpenQuote()
        {
            return !AppObject.RunningRemoteVendorFunction;
        }

        /// <summary>
        /// Opens the quote from the local database into the quote tabs, on the given tab; a quote
        /// already open is brought to the front. The load locks the quote when CheckLocking is set
        /// (a quote locked by another user is refused, the load saying by whom); the programming
        /// points' BeforeQuoteOpen may refuse the loaded quote (then it is unlocked), and after
        /// AfterQuoteOpen the page is redisplayed when they ask for it (RefreshQuote). The second,
        /// sixth, eighth, ninth and tenth arguments (false; false; true from the alternate, false
        /// from the copy; an empty text; false) are not read: nothing in the code shows what they
        /// choose.
        /// </summary>
        public bool Current_OpenQuote(Guid QuoteID, bool bUnread2, string StartTab, bool CheckLocking, bool UseThread,
            bool bUnread6, bool SkipOpenQuoteCheck, bool bUnread8, string sUnread9, bool bUnread10)
        {
            if (m_oCQ.ContainsKey(QuoteID))
            {
                m_oQuoteControl.DisplayQuote(QuoteID, StartTab);
                return true;
            }
            if (!SkipOpenQuoteCheck && !CanOpenQuote())
                return false;
            clsQuotation oQuote = new clsQuotation(new PersonalInfoTag { gUserID = AppObject.User.UserID, gMachineID = AppObject.User.MachineID });
            if (!oSQO.LoadQuote(QuoteID, ref oQuote, CheckLocking, UseThread, AppObject.AppConfig.ApplicationName, true))
                return false;
            if (!m_oProgrammingPoints.BeforeQuoteOpen(oQuote, AppObject))
            {
                if (CheckLocking)
                    AppObject.DataAccess.UnlockQuote(QuoteID, AppObject.DataAccess.UserID);
                return false;
            }
            m_oCQ[QuoteID] = new CurrentQuote { oCurrentOpenQuote = oQuote };
            m_oQuoteControl.AddQuote(oQuote, AppObject, m_oProgrammingPoints.GetCustomUIFrameworkInstance(), StartTab);
            m_oProgrammingPoints.AfterQuoteOpen(oQuote, AppObject);
            RefreshQuoteAfterProgrammingPoints();
            return true;
        }

        /// <summary>
        /// The new-quote form names the new quote's project and quote (ProjectName and QuoteName
        /// first); false when the user cancels it. FormStartTime and FormEndTime are when the form
        /// was open; it offers no PK or component master choice, so UseLatestPK and
        /// UseExactComponentMasters are false. OldQuote, the copy's source, and the last argument
        /// are not read.
        /// </summary>
        private bool Current_RunNewQuoteWorkflow(string ProjectName, string QuoteName, ref clsQuotation NewQuote, clsQuotation OldQuote,
            out DateTime FormStartTime, out DateTime FormEndTime, out bool UseLatestPK, out bool UseExactComponentMasters, bool bUnread9)
        {
            UseLatestPK = false;
            UseExactComponentMasters = false;
            using (FormNewQuote oForm = new FormNewQuote(Icon, ProjectName, QuoteName))
            {
                FormStartTime = DateTime.Now;
                DialogResult eResult = oForm.ShowDialog(this);
                FormEndTime = DateTime.Now;
                if (eResult != DialogResult.OK)
                    return false;
                NewQuote.ProjectName = oForm.ProjectName;
                NewQuote.QuotationName = oForm.QuoteName;
            }
            return true;
        }

        /// <summary>
        /// A new, empty quote of the user: the new-quote form names it, the programming points'
        /// AfterNewQuote runs, then their save hooks around its save to the local database (BeforeQuoteSave
        /// first), and it joins the project tree and opens (the after-save hooks run whether it opens or
        /// not, as for a copy). Guid.Empty when the form is cancelled, a hook refuses or the quote can't open.
        /// </summary>
        public Guid CreateNewQuote()
        {
            if (!CanOpenQuote())
                return Guid.Empty;
            clsQuotation oNewQuote = new clsQuotation { QuotationID = Guid.NewGuid(), Status = QuoteStatus.Open };
            oNewQuote.PIT = new PersonalInfoTag { gUserID = AppObject.User.UserID, gMachineID = AppObject.User.MachineID };
            DateTime dtFormStart, dtFormEnd;
            bool bUseLatestPK, bUseExactComponentMasters;
            if (!Current_RunNewQuoteWorkflow(string.Empty, AppObject.AppConfig.DefaultQuoteName, ref oNewQuote, null,
                out dtFormStart, out dtFormEnd, out bUseLatestPK, out bUseExactComponentMasters, false))
                return Guid.Empty;
            if (!m_oProgrammingPoints.AfterNewQuote(new NewQuoteInfo(AppObject, oNewQuote))
                || !m_oProgrammingPoints.BeforeQuoteSave(new BeforeQuoteSaveParameter(AppObject, oNewQuote)))
                return Guid.Empty;
            SaveQuoteInfo oSaveQuoteInfo = new SaveQuoteInfo(AppObject, oNewQuote, false);
            m_oProgrammingPoints.BeforeQuoteSaveEvent(oSaveQuoteInfo);
            oSQO.SaveQuote(oNewQuote, true, true);
            projectControl1.AddRecentQuotes(new ArrayList { oNewQuote.QuotationID });
            bool bOpened = Current_OpenQuote(oNewQuote.QuotationID, false, null, true, true, false, true, false, string.Empty, false);
            m_oProgrammingPoints.AfterQuoteSaveEvent(oSaveQuoteInfo);
            m_oProgrammingPoints.AfterQuoteSave(oNewQuote, AppObject);
            return bOpened ? oNewQuote.QuotationID : Guid.Empty;
        }

        /// <summary>A vendor's system asks for a new quote (the host's CreateQuote); it is made on the window's thread.</summary>
        private void VendorHost_CreateNewQuote(QuoteInputData InputData)
        {
            BeginInvoke(new Func<Guid>(CreateNewQuote));
        }

        /// <summary>
        /// A vendor's system asks to edit a quote (the host's EditQuote): it opens on screen, and
        /// its close hands it back to the vendor's system (the host's QuoteClosed).
        /// </summary>
        private bool VendorHost_EditQuote(QuoteInputData InputData)
        {
            return (bool)Invoke(new Func<bool>(() =>
            {
                if (!Current_OpenQuote(InputData.QuoteID, false, null, true, true, false, false, false, string.Empty, false))
                    return false;
                m_oCQ[InputData.QuoteID].OpenedByVendor = true;
                return true;
            }));
        }

        /// <summary>
        /// Closes the open quote: the programming points' BeforeCloseQuote runs, its page leaves the
        /// quote tabs, its lock is given back and AfterCloseQuote runs; a quote a vendor's system
        /// opened is handed back to it through the host's QuoteClosed.
        /// </summary>
        public void CloseQuote(Guid QuoteID)
        {
            CurrentQuote oCurrentQuote;
            if (!m_oCQ.TryGetValue(QuoteID, out oCurrentQuote))
                return;
            clsQuotation oQuote = oCurrentQuote.oCurrentOpenQuote;
            m_oProgrammingPoints.BeforeCloseQuote(new BeforeCloseQuoteInfo(AppObject, oQuote));
            m_oQuoteControl.RemoveQuote(QuoteID);
            m_oCQ.Remove(QuoteID);
            AppObject.DataAccess.UnlockQuote(QuoteID, AppObject.DataAccess.UserID);
            m_oProgrammingPoints.AfterCloseQuote(new CloseQuoteInfo(AppObject, oQuote));
            if (oCurrentQuote.OpenedByVendor && m_oVendorHost != null)
                m_oVendorHost.QuoteIsClosed(oQuote);
        }
    }
}
