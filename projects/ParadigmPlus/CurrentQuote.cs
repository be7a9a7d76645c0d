using TormeVex.Quotation;

namespace WeltaRia.ClientApplication
{
    /// <summary>A quote open in the main window (Form1's m_oCQ, by quote ID).</summary>
    public class CurrentQuote
    {
        public clsQuotation oCurrentOpenQuote;
        /// <summary>The quote's parent, when it is an alternate; Form1's alternate keeps its child quotes up to date (the open path sets none: nothing shows the parent loaded with it).</summary>
        public clsQuotation ParentQuote;
        /// <summary>A vendor's system opened the quote (the remoting host's EditQuote): its close is handed back to it.</summary>
        public bool OpenedByVendor;
    }
}
