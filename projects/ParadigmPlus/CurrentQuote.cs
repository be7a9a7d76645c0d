using TormeVex.Quotation;

namespace WeltaRia.ClientApplication
{
    /// <summary>A quote open in the main window (Form1's m_oCQ, by quote ID).</summary>
    public class CurrentQuote
    {
        public clsQuotation oCurrentOpenQuote;
    }
}
